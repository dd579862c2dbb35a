Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Net.Sockets

Public Class ForwardTests

    ''' <summary>
    ''' A whole session; Take(6) drops the QUIT to test a client that just leaves.
    ''' </summary>
    Private Shared ReadOnly one_mail() As String = {"HELO c", "MAIL FROM:<a@x.org>", "RCPT TO:<b@y.org>", "DATA", "body", ".", "QUIT"}

    Private Shared Function server_ini(ByVal port As Integer, ByVal ParamArray more() As String) As String
        Return ini({"[common]", "autostart=1", "[client]", "port=" & port, "ip=127.0.0.1"}.Concat(more).ToArray())
    End Function

    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub The_mails_of_a_session_reach_the_upstream_unchanged_at_QUIT(ByVal auth As Boolean)
        ' With auth the upstream demands user1/pw1, which the INI gives with smtpauth=1. Without
        ' auth the upstream takes mail without AUTH and smtpauth is 0.
        Using up As Upstream = If(auth, New Upstream("user1", "pw1"), New Upstream())
            Dim port As Integer = free_port()
            Dim f As Form1 = open_form(server_ini(port, "[server]", "smtpauth=" & If(auth, 1, 0),
                "port=" & up.port, "host=127.0.0.1", "user=user1", "pass=pw1"))
            Try
                ' Two mails in one session; "..dot line" is the client's dot-stuffed form of ".dot
                ' line".
                Dim replies As List(Of String) = talk(port, "EHLO client",
                    "MAIL FROM:<a@x.org>", "RCPT TO:<b@y.org>", "RCPT TO:<c@z.org>", "DATA", "Subject: one", "", "first body", "..dot line", ".",
                    "MAIL FROM:<d@x.org>", "RCPT TO:<e@y.org>", "DATA", "Subject: two", "", "second body", ".",
                    "QUIT")
                Assert.Equal("221 Bye", replies.Last())
                Assert.True(sent(f))
                ' Smtp.Send passes the stuffed line on as it stands and the upstream takes one dot
                ' off, so ".dot line" is expected.
                Assert.Contains(ini("MAIL FROM:<a@x.org>", "RCPT TO:<b@y.org>", "RCPT TO:<c@z.org>", "DATA",
                                    "Subject: one", "", "first body", ".dot line", "."), up.received("second body"))
                Assert.Contains(ini("MAIL FROM:<d@x.org>", "RCPT TO:<e@y.org>", "DATA",
                                    "Subject: two", "", "second body", "."), up.text)
            Finally
                close_form(f)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub Protocol_errors_get_their_replies()
        Dim port As Integer = free_port()
        Dim f As Form1 = open_form(server_ini(port))
        Try
            ' replies(0) is the greeting, so Skip(1) lines up each command with its reply below.
            Dim replies As List(Of String) = talk(port, "HELO c", "DATA", "MAIL FROM a@x.org", "RCPT TO b@x.org", "XYZZY",
                "MAIL FROM:<a@x.org>", "DATA", "RCPT TO:<b@x.org>", "RSET", "DATA")
            Assert.StartsWith("220 ", replies(0))
            ' HELO gets 250 and DATA before MAIL gets 503. MAIL and RCPT without a colon get 501,
            ' and an unknown verb gets 502. A valid MAIL gets 250, DATA without recipients 503,
            ' and RCPT 250. RSET clears the transaction, so DATA asks for MAIL FROM again.
            Assert.Equal({"250 Ok", "503 Error Need MAIL FROM", "501 Syntax Error", "501 Syntax Error", "502 Unknown Command",
                          "250 Ok", "503 Error Need RCPT TO", "250 Ok", "250 flushed", "503 Error Need MAIL FROM"}, replies.Skip(1))
        Finally
            close_form(f)
        End Try
    End Sub

    <Fact>
    Public Sub Profiles_choose_the_upstream_by_sender_and_fall_back_only_when_set()
        ' Each upstream has its own credentials, which match only the server settings that point
        ' at it.
        Using common As New Upstream("cu", "cp"), profile As New Upstream("pu", "pp")
            Dim port As Integer = free_port()
            Dim f As Form1 = open_form(server_ini(port,
                "[server]", "smtpauth=1", "port=" & common.port, "host=127.0.0.1", "user=cu", "pass=cp", "select_smtp=2", "send_common_smtp=0",
                "[smtp]", "sum=1", "use_flag1=1", "smtpauth1=1", "port1=" & profile.port, "server1=127.0.0.1", "user1=pu", "pass1=pp", "from_email1=p@x.org"))
            Try
                Dim replies As List(Of String) = talk(port, "HELO c", "MAIL FROM:<other@x.org>",
                    "MAIL FROM:<p@x.org>", "RCPT TO:<r@y.org>", "DATA", "profile mail", ".", "QUIT")
                ' With select_smtp=2 and send_common_smtp=0, a sender no profile lists is refused
                ' at MAIL FROM. The session goes on, and the next MAIL FROM, for the profile's
                ' address, gets 250.
                Assert.Equal("501 Invalid From Address", replies(2))
                Assert.Equal("250 Ok", replies(3))
                Assert.True(sent(f))
                Assert.Contains("MAIL FROM:<p@x.org>", profile.received("profile mail"))

                ' With send_common_smtp an unknown sender goes through the common server.
                f.clsServer.out_send_common_smtp = True
                f.frm_log.clear_log()
                replies = talk(port, "HELO c", "MAIL FROM:<other@x.org>", "RCPT TO:<r@y.org>", "DATA", "common mail", ".", "QUIT")
                Assert.Equal("250 Ok", replies(2))
                Assert.True(sent(f))
                Assert.Contains("MAIL FROM:<other@x.org>", common.received("common mail"))
                ' The profile's upstream got nothing of this mail.
                Assert.DoesNotContain("common mail", profile.text)
            Finally
                close_form(f)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub A_client_not_in_the_allowed_list_is_closed_without_a_session()
        Dim port As Integer = free_port()
        Dim f As Form1 = open_form(ini("[common]", "autostart=1", "[client]", "port=" & port, "ip=127.0.0.2"))
        Try
            Assert.Null(talk(port)(0))
            wait_log(f, "許可されていない接続です(127.0.0.1)")

            ' An empty list lets in this machine's loopback alone, not a host on the network.
            f.clsServer.in_ip = ""
            Assert.StartsWith("220 ", talk(port)(0))
            ' Takes the first non-loopback IPv4 address of any interface; First throws if the
            ' machine has none.
            Dim outer As String = NetworkInterface.GetAllNetworkInterfaces().
                SelectMany(Function(n) n.GetIPProperties().UnicastAddresses).Select(Function(u) u.Address).
                First(Function(a) a.AddressFamily = AddressFamily.InterNetwork AndAlso Not IPAddress.IsLoopback(a)).ToString()
            ' talk_to reaches the server through that address, so the connection does not come
            ' from loopback.
            Assert.Null(talk_to(outer, port)(0))
            wait_log(f, "許可されていない接続です(" & outer & ")")
        Finally
            close_form(f)
        End Try
    End Sub

    <Fact>
    Public Sub Mails_go_out_when_the_client_leaves_without_QUIT_and_a_later_unsent_mail_fails_the_sending()
        Using up As New Upstream()
            Dim port As Integer = free_port()
            Dim f As Form1 = open_form(server_ini(port, "[server]", "smtpauth=0", "select_smtp=2",
                "[smtp]", "sum=2", "use_flag1=1", "smtpauth1=0", "port1=" & up.port, "server1=127.0.0.1", "from_email1=a@x.org",
                "use_flag2=1", "smtpauth2=0", "port2=" & free_port(), "server2=127.0.0.1", "from_email2=d@x.org"))
            Try
                ' Six lines end after the first mail's "." without QUIT, and the mail still goes
                ' out when the client leaves.
                talk(port, one_mail.Take(6).ToArray())
                Assert.True(sent(f))
                Assert.Contains("body", up.received("body"))

                f.frm_log.clear_log()
                talk(port, "HELO c", "MAIL FROM:<a@x.org>", "RCPT TO:<b@y.org>", "DATA", "first", ".",
                    "MAIL FROM:<d@x.org>", "RCPT TO:<e@y.org>", "DATA", "second", ".", "QUIT")
                ' The first mail has a working upstream and the second has none. The log names the
                ' failure as message 2 of 2, and the sending counts as failed.
                Assert.False(sent(f))
                Assert.Contains("(2/2)番目のメッセージ送信においてSMTPサーバ(127.0.0.1)に接続できませんでした", log_text(f))
            Finally
                close_form(f)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub Upstream_failures_reach_the_log_with_their_reason()
        Using up As New Upstream("u", "right")
            Dim port As Integer = free_port()
            ' host= is empty, so the first attempt fails before connecting. The password is wrong
            ' for the upstream, and the second attempt meets that.
            Dim f As Form1 = open_form(server_ini(port, "[server]", "smtpauth=1", "port=" & up.port, "host=", "user=u", "pass=wrong"))
            Try
                talk(port, one_mail)
                Assert.False(sent(f))
                Assert.Contains("共用SMTPサーバー名を指定してください", log_text(f))

                f.frm_log.clear_log()
                f.clsServer.out_server = "127.0.0.1"
                talk(port, one_mail)
                Assert.False(sent(f))
                ' 535 is the upstream's AUTH refusal; Smtp.expect keeps it in message, and it
                ' appears in the log.
                Assert.Contains("535", log_text(f))

                f.frm_log.clear_log()
                f.clsServer.out_port = free_port()
                talk(port, one_mail)
                Assert.False(sent(f))
                Assert.Contains("に接続できませんでした", log_text(f))
                ' None of the three attempts got a mail through.
                Assert.DoesNotContain("body", up.text)
            Finally
                close_form(f)
            End Try
        End Using
    End Sub

End Class

Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Partial Public Class ClassServer
    ''' <summary>
    ''' Messages completed in the current session. MySession fills it when a lone "." ends a DATA
    ''' block, and manage_proxy_smtp consumes it after the client has gone. The array is kept one
    ''' slot longer than received_sum, so the next message can always be written at index
    ''' received_sum.
    ''' </summary>
    Private received_que() As MailQue
    ''' <summary>
    ''' Number of filled slots in received_que. It is reset to 0 by init_address(True) and again
    ''' after the queue has been forwarded.
    ''' </summary>
    Private received_sum As Integer
    ''' <summary>
    ''' Session state in MySession. In command mode lines are read as SMTP verbs; in data mode every
    ''' line is collected as message text until a line holding only ".".
    ''' </summary>
    Public Enum ACTION_TYPE As Integer
        command = 1
        data = 2
    End Enum
    ''' <summary>
    ''' Pending-connection queue length requested from Socket.Listen. Clients are served one at a
    ''' time on the service thread, so others wait in this queue.
    ''' </summary>
    Private Const DF_BACKLOG As Integer = 2

    ''' <summary>
    ''' Closing this socket from stop_service makes the blocking Accept in MyServiceLoop throw,
    ''' which is how the accept loop ends.
    ''' </summary>
    Private myListenSocket As Socket
    Private mySessionSocket As Socket
    Private myThread As Threading.Thread

    Delegate Sub disp_msgDelegate(ByVal msg As String)
    ''' <summary>
    ''' Points at the form's disp_msg. MyPrint calls it through Invoke because the service thread is
    ''' not the form's thread.
    ''' </summary>
    Private disp_msgMarshaler As disp_msgDelegate

    Public Delegate Sub disp_modeDelegate(mode As Boolean)
    ''' <summary>
    ''' Points at the form's disp_mode, which is told whether the service is running.
    ''' </summary>
    Private disp_modeMarshaler As disp_modeDelegate

    ''' <summary>
    ''' All state below is Shared, so the settings and the message being received are common to
    ''' every ClassServer instance.
    ''' </summary>
    Private Shared _isRunning As Boolean = False
    Private Shared _p_form As Form1 = Nothing
    Private Shared _in_port As Integer = Module1.APPLICATION_DEFAULT_SMTP_PORT
    ''' <summary>
    ''' Comma-separated client IP addresses allowed to connect. An empty value allows only loopback
    ''' clients; see is_valid_remote.
    ''' </summary>
    Private Shared _in_ip As String = ""
    Private Shared _out_smtpauth As Boolean = True
    Private Shared _out_port As Integer = Module1.APPLICATION_DEFAULT_SUBMISSION_PORT
    Private Shared _out_server As String = ""
    Private Shared _out_user As String = ""
    Private Shared _out_pass As String = ""
    ''' <summary>
    ''' Value 2 picks the outgoing server per sender address from _smtplist, in both smtp_mail and
    ''' manage_proxy_smtp. Any other value uses the common _out_* settings for every message.
    ''' </summary>
    Private Shared _out_select_smtp As Integer = 1
    ''' <summary>
    ''' Only used when _out_select_smtp is 2. It lets senders with no _smtplist entry be accepted
    ''' and sent through the common server.
    ''' </summary>
    Private Shared _out_send_common_smtp As Boolean = False
    Private Shared _smtplist As New List(Of SmtpStruct)

    Private Shared _disp_command As Boolean = True
    Private Shared _disp_body As Boolean = True
    Private Shared _disp_debug As Boolean = True

    ''' <summary>
    ''' Envelope and body lines of the message currently being received. init_address clears them.
    ''' </summary>
    Private Shared remote_ip As String = ""
    Private Shared from_address As String = ""
    Private Shared rcpt_address As New List(Of String)
    Private Shared send_data As New List(Of String)
    ''' <summary>
    ''' One captured message. MySession gives it its own new lists, so clearing the shared
    ''' rcpt_address and send_data afterwards leaves queued messages intact.
    ''' </summary>
    Private Structure MailQue
        Dim from_address As String
        Dim rcpt_address As List(Of String)
        Dim send_data As List(Of String)
    End Structure

    Property p_form() As Form1
        Set(Value As Form1)
            _p_form = Value
        End Set
        Get
            Return _p_form
        End Get
    End Property

    ''' <summary>
    ''' Read only when MyServiceLoop binds, so a change takes effect at the next start. in_ip, by
    ''' contrast, is checked on every accepted connection.
    ''' </summary>
    Property in_port() As Integer
        Set(Value As Integer)
            _in_port = Value
        End Set
        Get
            Return _in_port
        End Get
    End Property
    Property in_ip() As String
        Set(Value As String)
            _in_ip = Value
        End Set
        Get
            Return _in_ip
        End Get
    End Property
    Property out_smtpauth() As Boolean
        Set(Value As Boolean)
            _out_smtpauth = Value
        End Set
        Get
            Return _out_smtpauth
        End Get
    End Property
    Property out_port() As Integer
        Set(Value As Integer)
            _out_port = Value
        End Set
        Get
            Return _out_port
        End Get
    End Property
    Property out_server() As String
        Set(Value As String)
            _out_server = Value
        End Set
        Get
            Return _out_server
        End Get
    End Property
    Property out_user() As String
        Set(Value As String)
            _out_user = Value
        End Set
        Get
            Return _out_user
        End Get
    End Property
    Property out_pass() As String
        Set(Value As String)
            _out_pass = Value
        End Set
        Get
            Return _out_pass
        End Get
    End Property
    Property disp_command() As Boolean
        Set(Value As Boolean)
            _disp_command = Value
        End Set
        Get
            Return _disp_command
        End Get
    End Property
    Property disp_body() As Boolean
        Set(Value As Boolean)
            _disp_body = Value
        End Set
        Get
            Return _disp_body
        End Get
    End Property
    Property disp_debug() As Boolean
        Set(Value As Boolean)
            _disp_debug = Value
        End Set
        Get
            Return _disp_debug
        End Get
    End Property
    Property out_select_smtp() As Integer
        Set(Value As Integer)
            _out_select_smtp = Value
        End Set
        Get
            Return _out_select_smtp
        End Get
    End Property
    Property out_send_common_smtp() As Boolean
        Set(Value As Boolean)
            _out_send_common_smtp = Value
        End Set
        Get
            Return _out_send_common_smtp
        End Get
    End Property

    Friend Property smtplist() As List(Of SmtpStruct)
        Set(Value As List(Of SmtpStruct))
            _smtplist = Value
        End Set
        Get
            Return _smtplist
        End Get
    End Property

    ''' <summary>
    ''' A start request while running, or a stop request while stopped, only logs a message and
    ''' leaves the state unchanged.
    ''' </summary>
    Property isRunning() As Boolean
        Set(ByVal Value As Boolean)
            If Value Then
                '起動
                If _isRunning Then
                    MyPrint("(x)サービスは既に起動しています" & vbCrLf)
                Else
                    MyPrint("サービスを起動中 ...")
                    ' The flag is set before the thread starts so that a bind or listen exception
                    ' in MyServiceLoop is treated as a start failure.
                    _isRunning = Value
                    ' start_service only reports whether the thread was created. A later bind
                    ' failure is logged by MyServiceLoop, which clears the flag itself.
                    If start_service() Then
                        MyPrint("(o)Succeed" & vbCrLf)
                    Else
                        _isRunning = Not (Value)
                        MyPrint("(x)Failed" & vbCrLf)
                    End If
                End If
            Else
                '停止
                If _isRunning Then
                    MyPrint("サービスを停止中 ...")
                    ' The flag is cleared before the sockets are closed, so the exception the
                    ' closed listener raises in MyServiceLoop is taken as a requested stop and not
                    ' reported as an error.
                    _isRunning = Value
                    If stop_service() Then
                        MyPrint("(o)Succeed" & vbCrLf)
                    Else
                        _isRunning = Not (Value)
                        MyPrint("(x)Failed" & vbCrLf)
                    End If
                Else
                    MyPrint("(x)サービスは起動していません" & vbCrLf)
                End If
            End If
            ' The form is told the resulting state on every call, including rejected requests.
            _disp_mode(_isRunning)
        End Set
        Get
            Return _isRunning
        End Get
    End Property
    ''' <summary>
    ''' The form must be given here before MyPrint or _disp_mode are used, since both invoke through
    ''' it.
    ''' </summary>
    Public Sub New(ByVal f As Form1)
        _p_form = f
        disp_msgMarshaler = AddressOf f.disp_msg
        disp_modeMarshaler = AddressOf f.disp_mode
    End Sub
    ''' <summary>
    ''' Hands a log line to the form's thread, so lines from the service thread reach the log window.
    ''' </summary>
    Public Sub MyPrint(ByVal msg As String)
        ' Invoke is synchronous, so the calling thread waits for the form's handler. Any exception
        ' is discarded so that logging never ends a session.
        Try
            _p_form.Invoke(Me.disp_msgMarshaler, New Object() {msg})
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Same pattern as MyPrint, for the running-state indicator on the form.
    ''' </summary>
    Public Sub _disp_mode(mode As Boolean)
        Try
            _p_form.Invoke(Me.disp_modeMarshaler, New Object() {mode})
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Creates the service thread only when none exists and returns False otherwise. It is a
    ''' background thread, so it does not keep the process alive on exit.
    ''' </summary>
    Friend Function start_service() As Boolean
        Dim ret As Boolean = False

        If myThread Is Nothing Then
            myThread = New Threading.Thread(AddressOf MyServiceLoop)
            myThread.IsBackground = True
            '待機スレッド起動
            myThread.Start()
            ret = True
        End If
        Return ret
    End Function
    ''' <summary>
    ''' サービスを停止する
    ''' </summary>
    Friend Function stop_service(Optional msg As String = "") As Boolean
        Dim ret As Boolean = False

        If myThread IsNot Nothing Then
            'ソケット停止
            Try
                If IsNothing(myListenSocket) = False Then
                    myListenSocket.Close()
                    myListenSocket = Nothing
                End If
                If IsNothing(mySessionSocket) = False Then
                    mySessionSocket.Close()
                    mySessionSocket = Nothing
                End If
            Catch ex As Exception

            End Try

            'スレッド停止
            Try
                myThread.Abort()
            Catch ex As Exception

            Finally
                myThread = Nothing

                ret = True

                If msg <> "" Then
                    MessageBox.Show(msg, Module1.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End Try
        End If

        Return ret
    End Function
    Private Function is_valid_remote(ip As String) As Boolean
        If _in_ip = "" Then
            Return IPAddress.IsLoopback(IPAddress.Parse(ip))
        End If

        Dim tmp() As String = Split(_in_ip, ",")
        Dim result As Boolean = False
        Dim idx As Integer

        For idx = 0 To tmp.GetUpperBound(0)
            If tmp(idx) = ip Then
                result = True
                Exit For
            End If
        Next

        Return result
    End Function
    ''' <summary>
    ''' Runs on the service thread. It binds, listens, then accepts and serves clients one at a
    ''' time. The loop has no normal exit; it ends only through an exception, which is either a
    ''' requested stop or a failure, depending on _isRunning.
    ''' </summary>
    Public Sub MyServiceLoop()


        Dim accept_count As Integer = 0

        If IsNothing(myListenSocket) = False Then
            myListenSocket.Close()
            myListenSocket = Nothing
        End If
        If IsNothing(mySessionSocket) = False Then
            mySessionSocket.Close()
            mySessionSocket = Nothing
        End If

        Try

            ' An IPv4 socket bound to IPAddress.Any listens on every local IPv4 interface. Client
            ' filtering happens only after Accept, in is_valid_remote.
            myListenSocket = New Socket(System.Net.Sockets.AddressFamily.InterNetwork, System.Net.Sockets.SocketType.Stream, System.Net.Sockets.ProtocolType.Tcp)

            MyPrint("Socket Created" & vbCrLf)

            Dim localAddress As System.Net.IPAddress = System.Net.IPAddress.Any
            Dim localEP As System.Net.EndPoint = New System.Net.IPEndPoint(localAddress, _in_port)
            myListenSocket.Bind(localEP)

            MyPrint("Bind OK" & vbCrLf)

            myListenSocket.Listen(DF_BACKLOG)

            MyPrint("Listen Start" & vbCrLf)

            Do

                ' Blocks until a client connects, or throws once stop_service has closed the
                ' listener.
                mySessionSocket = myListenSocket.Accept()
                accept_count = accept_count + 1

                Dim clientEP As EndPoint = mySessionSocket.RemoteEndPoint
                remote_ip = CType(clientEP, System.Net.IPEndPoint).Address.ToString()
                If is_valid_remote(remote_ip) Then
                    MyPrint("[" & accept_count & "]ホスト(" & remote_ip & ")と接続しました。ソケットが作られました" & vbCrLf)

                    ' The session, including forwarding its messages afterwards, runs
                    ' synchronously on this thread. The next client is not accepted until it
                    ' returns.
                    MySession(mySessionSocket)

                    MyPrint("接続を切断しました" & vbCrLf)
                Else
                    MyPrint("許可されていない接続です(" & remote_ip & ")" & vbCrLf)

                    Try
                        ' A rejected client is disconnected without ever receiving the SMTP
                        ' greeting.
                        mySessionSocket.Shutdown(SocketShutdown.Send)
                        MyPrint("クライアントへの送信をシャットダウンしました" & vbCrLf)
                        mySessionSocket.Close()
                        MyPrint("ソケットを閉じました" & vbCrLf)
                    Catch ex As Exception
                        MyPrint("* ソケットを閉じる時にエラーが発生しました" & vbCrLf & ex.Message & vbCrLf)
                    End Try

                End If

            Loop

        Catch ex As Exception

            ' Reached with _isRunning still True only on a real failure, such as the port already
            ' being in use. After a requested stop the exception is ignored.
            If _isRunning Then

                If IsNothing(myListenSocket) = False Then
                    myListenSocket.Close()
                    myListenSocket = Nothing
                End If
                If IsNothing(mySessionSocket) = False Then
                    mySessionSocket.Close()
                    mySessionSocket = Nothing
                End If

                MyPrint("* 起動に失敗しました" & vbCrLf & ex.Message & vbCrLf)
                _isRunning = False
                _disp_mode(_isRunning)

                ' Passing a message makes stop_service show an error dialog and clear myThread, so
                ' the service can be started again.
                stop_service("起動に失敗したため待機スレッドを終了しました")
            End If

        End Try

    End Sub

    ''' <summary>
    ''' The 220 greeting uses the first address in the local host's DNS entry. If resolution throws,
    ''' MySession's inner handler closes the socket.
    ''' </summary>
    Public Sub smtp_connect(ByRef sent As String)
        Dim hn As String, hi As System.Net.IPAddress

        hn = System.Net.Dns.GetHostName()
        hi = System.Net.Dns.GetHostEntry(hn).AddressList(0)

        sent = "220 " & hi.ToString & " ESMTP " & Module1.ApplicationName & " " & Module1.ApplicationVersion

    End Sub
    ''' <summary>
    ''' Each handler sets the reply line in sent. The return value is True only when the session
    ''' should end, which among these handlers only smtp_quit does. The HELO argument is ignored.
    ''' </summary>
    Public Function smtp_helo(ByVal recv As String, ByRef sent As String) As Boolean

        sent = "250 Ok"

        Return False
    End Function
    Public Function smtp_ehlo(ByVal recv As String, ByRef sent As String) As Boolean

        sent = "250 Ok"

        Return False
    End Function
    Public Function smtp_quit(ByVal recv As String, ByRef sent As String) As Boolean

        sent = "221 Bye"

        Return True
    End Function

    Public Function smtp_noop(ByVal recv As String, ByRef sent As String) As Boolean

        sent = "250 Ok"

        Return False
    End Function
    ''' <summary>
    ''' Replies with success text only; no queue processing happens.
    ''' </summary>
    Public Function smtp_etrn(ByVal recv As String, ByRef sent As String) As Boolean

        sent = "250 Queuing started"

        Return False
    End Function


    Public Function smtp_unknown(ByVal recv As String, ByRef sent As String) As Boolean

        sent = "502 Unknown Command"

        Return False
    End Function
    Public Function smtp_mail(ByVal recv As String, ByRef sent As String) As Boolean
        Dim idx As Integer
        Dim address As String

        idx = recv.IndexOf(":")
        address = ""

        If idx > 0 Then

            If True Or from_address = "" Then

                address = recv.Substring(idx)
                address = address.Replace("<", "")
                address = address.Replace(">", "")
                address = address.Replace(" ", "")
                address = address.Replace(":", "")
                address = address.Replace(ControlChars.Quote, "")

                ' In mode 2 the sender must match an _smtplist entry (index 0 or more) unless
                ' common fallback is on. Otherwise the reply is 501 and from_address keeps its
                ' previous value.
                If _out_select_smtp = 2 Then
                    If 0 <= Module1.get_smtp_idx_from_email(address, _smtplist) Then
                        'OK
                        from_address = address
                        sent = "250 Ok"
                    Else
                        If _out_send_common_smtp Then
                            'OK
                            from_address = address
                            sent = "250 Ok"
                        Else
                            sent = "501 Invalid From Address"
                        End If
                    End If
                Else
                    from_address = address
                    sent = "250 Ok"
                End If
            Else
                sent = "503 Error Command Order"
            End If
        Else
            sent = "501 Syntax Error"
        End If


        Return False
    End Function
    ''' <summary>
    ''' Uses the same stripping as smtp_mail. Every accepted address is appended, so duplicates and
    ''' an empty "&lt;&gt;" address are kept as given.
    ''' </summary>
    Public Function smtp_rcpt(ByVal recv As String, ByRef sent As String) As Boolean
        Dim idx As Integer, address As String

        idx = recv.IndexOf(":")
        address = ""

        If idx > 0 Then

            address = recv.Substring(idx)
            address = address.Replace("<", "")
            address = address.Replace(">", "")
            address = address.Replace(" ", "")
            address = address.Replace(":", "")
            address = address.Replace(ControlChars.Quote, "")

            rcpt_address.Add(address)

            sent = "250 Ok"
        Else
            sent = "501 Syntax Error"
        End If


        Return False
    End Function
    ''' <summary>
    ''' Needs a sender and at least one recipient. On success it switches MySession to data mode
    ''' through the ByRef action_mode.
    ''' </summary>
    Public Function smtp_data(ByVal recv As String, ByRef sent As String, ByRef action_mode As Integer) As Boolean

        If from_address = "" Then
            sent = "503 Error Need MAIL FROM"
        Else
            If rcpt_address.Count = 0 Then
                sent = "503 Error Need RCPT TO"
            Else
                action_mode = ACTION_TYPE.data
                sent = "354 Enter mail"
            End If
        End If

        Return False
    End Function
    ''' <summary>
    ''' Clears only the message being built. Messages already completed in this session stay queued
    ''' for forwarding.
    ''' </summary>
    Public Function smtp_rset(ByVal recv As String, ByRef sent As String) As Boolean

        init_address(False)

        sent = "250 flushed"

        Return False
    End Function
    ''' <summary>
    ''' With clear_all it also empties the queue and leaves a single free slot, which is the state
    ''' MySession needs at session start.
    ''' </summary>
    Public Sub init_address(Optional clear_all As Boolean = True)

        from_address = ""
        rcpt_address.Clear()
        send_data.Clear()

        If clear_all Then
            If received_sum > 0 Then
                Dim idx As Integer

                For idx = 0 To received_sum - 1
                    received_que(idx).rcpt_address.Clear()
                    received_que(idx).send_data.Clear()
                Next
            End If
            received_sum = 0
            ReDim received_que(0)
        End If
    End Sub
    ''' <summary>
    ''' Reply sent after the terminating "."; MySession does the queuing itself.
    ''' </summary>
    Public Function smtp_dot(ByVal recv As String, ByRef sent As String) As Boolean

        sent = "250 Ok"

        Return False
    End Function
    ''' <summary>
    ''' Dispatches the session-wide verbs by case-insensitive prefix. Only QUIT returns True.
    ''' </summary>
    Public Function everywhere_command(ByVal myRecvData As String, ByRef mySendData As String, ByRef action_mode As Integer) As Boolean
        Dim myBreak As Boolean = False

        If myRecvData.StartsWith("QUIT", StringComparison.CurrentCultureIgnoreCase) Then
            myBreak = smtp_quit(myRecvData, mySendData)
        ElseIf myRecvData.StartsWith("HELO", StringComparison.CurrentCultureIgnoreCase) Then
            myBreak = smtp_helo(myRecvData, mySendData)
        ElseIf myRecvData.StartsWith("EHLO", StringComparison.CurrentCultureIgnoreCase) Then
            myBreak = smtp_ehlo(myRecvData, mySendData)
        ElseIf myRecvData.StartsWith("NOOP", StringComparison.CurrentCultureIgnoreCase) Then
            myBreak = smtp_noop(myRecvData, mySendData)
        ElseIf myRecvData.StartsWith("ETRN", StringComparison.CurrentCultureIgnoreCase) Then
            myBreak = smtp_etrn(myRecvData, mySendData)
        Else
            myBreak = smtp_unknown(myRecvData, mySendData)
        End If

        Return myBreak
    End Function
    ''' <summary>
    ''' Prefix test after upper-casing, so "noop" matches NOOP, and so does a longer word such as
    ''' "QUITX".
    ''' </summary>
    Public Function is_everywhere_command(cmd As String) As Boolean
        Dim cmds() As String = {"QUIT", "HELO", "EHLO", "NOOP", "ETRN"}
        Dim idx As Integer, ret As Boolean

        cmd = cmd.ToUpper

        ret = False
        For idx = 0 To cmds.GetUpperBound(0)
            If cmd.StartsWith(cmds(idx)) Then
                ret = True
                Exit For
            End If
        Next

        Return ret
    End Function
    ''' <summary>
    ''' Serves one connected client. It greets, reads CRLF lines, dispatches verbs or collects body
    ''' lines, and writes a reply whenever one is set. It stops on QUIT, on client disconnect or on
    ''' an error. Once the socket is closed, it forwards every completed message and empties the
    ''' queue.
    ''' </summary>
    Public Sub MySession(ByVal sock As Socket)
        Dim sr As StreamReader
        Dim recvData As String = ""
        Dim sendData As String = ""
        Dim ns As NetworkStream
        Dim sw As StreamWriter
        Dim myBreak As Boolean = False
        Dim action_mode As Integer
        Dim i As Integer

        Try
            ns = New NetworkStream(sock)
            sr = New StreamReader(ns, Encoding.ASCII)
            ' SMTP lines are CRLF-terminated. AutoFlush sends each reply as soon as it is written.
            sw = New StreamWriter(ns, Encoding.ASCII)

            sw.NewLine = vbCrLf
            sw.AutoFlush = True
            action_mode = ACTION_TYPE.command
            Try
                init_address()

                smtp_connect(sendData)
                sw.WriteLine(sendData)

                If _disp_command Then
                    MyPrint("S > " & sendData & vbCrLf)
                End If

                Do
                    ' Returns Nothing when the client closes the connection. Completed messages
                    ' are still forwarded after the loop.
                    recvData = sr.ReadLine()
                    If IsNothing(recvData) Then
                        MyPrint("クライアントから切断されました" & vbCrLf)
                        Exit Do
                    End If

                    If action_mode = ACTION_TYPE.command Then

                        If recvData.StartsWith("QUIT", StringComparison.CurrentCultureIgnoreCase) Then
                            myBreak = True
                        End If
                        If _disp_command Then
                            MyPrint("R < " & recvData & vbCrLf)
                        End If

                        If is_everywhere_command(recvData) Then
                            myBreak = everywhere_command(recvData, sendData, action_mode)
                        Else
                            If recvData.StartsWith("MAIL", StringComparison.CurrentCultureIgnoreCase) Then
                                myBreak = smtp_mail(recvData, sendData)
                            ElseIf recvData.StartsWith("RCPT", StringComparison.CurrentCultureIgnoreCase) Then
                                myBreak = smtp_rcpt(recvData, sendData)
                            ElseIf recvData.StartsWith("DATA", StringComparison.CurrentCultureIgnoreCase) Then
                                ' The envelope is logged for debugging even when smtp_data rejects
                                ' the command.
                                myBreak = smtp_data(recvData, sendData, action_mode)
                                '本文に移行
                                If _disp_debug Then
                                    MyPrint("(debug)FROM:" & from_address & vbCrLf)
                                    For i = 0 To rcpt_address.Count - 1
                                        MyPrint("(debug)TO:" & rcpt_address.Item(i) & vbCrLf)
                                    Next
                                End If

                            ElseIf recvData.StartsWith("RSET", StringComparison.CurrentCultureIgnoreCase) Then
                                myBreak = smtp_rset(recvData, sendData)

                            Else
                                myBreak = smtp_unknown(recvData, sendData)

                            End If
                        End If
                    ElseIf action_mode = ACTION_TYPE.data Then
                        If _disp_body Then
                            MyPrint("R < " & recvData & vbCrLf)
                        End If
                        ' Lines are stored exactly as received, including the final "." line.
                        send_data.Add(recvData)

                        ' Only a line holding nothing but "." ends the message.
                        If recvData = "." Then
                            myBreak = smtp_dot(recvData, sendData)
                            action_mode = ACTION_TYPE.command

                            ' The envelope is copied into new lists, because init_address(False)
                            ' below clears the shared ones. ReDim Preserve then adds the next free
                            ' slot: after the second message, received_sum is 2 and indices 0 to 2
                            ' exist.
                            received_que(received_sum).from_address = from_address

                            received_que(received_sum).rcpt_address = New List(Of String)
                            received_que(received_sum).rcpt_address.AddRange(rcpt_address)

                            received_que(received_sum).send_data = New List(Of String)
                            received_que(received_sum).send_data.AddRange(send_data)

                            received_sum = received_sum + 1
                            ReDim Preserve received_que(received_sum)


                            init_address(False)
                        Else
                            ' Body lines get no reply, so the empty sendData suppresses the write
                            ' below.
                            sendData = ""
                        End If

                    Else
                        myBreak = smtp_unknown(recvData, sendData)
                        myBreak = True
                    End If

                    If sendData <> "" Then
                        sw.WriteLine(sendData)
                        ' After "." the mode is already back to command, so the 250 reply is
                        ' logged under disp_command.
                        If action_mode = ACTION_TYPE.data Then
                            If _disp_body Then
                                MyPrint("S > " & sendData & vbCrLf)
                            End If
                        Else
                            If _disp_command Then
                                MyPrint("S > " & sendData & vbCrLf)
                            End If
                        End If

                    End If

                    If myBreak Then
                        Exit Do
                    End If
                Loop


                ' Sending is shut down before closing so the client sees a normal end of stream.
                sock.Shutdown(SocketShutdown.Send)
                MyPrint("クライアントへの送信をシャットダウンしました" & vbCrLf)
                sock.Close()
                MyPrint("ソケットを閉じました(1)" & vbCrLf)

            Catch ex As Exception
                If _disp_debug Then
                    MyPrint("* " & ex.Message & vbCrLf)
                Else
                    MyPrint("クライアントとの通信を切断しました" & vbCrLf)
                End If

                sock.Close()
                MyPrint("ソケットを閉じました(2)" & vbCrLf)

            End Try

            ' Forwarding starts only after the client has disconnected. The client already
            ' received 250 for each message, so delivery results appear only in the log.
            If received_sum > 0 Then
                Dim reason As String, ret As Boolean

                MyPrint("指定されたサーバにメールを送信開始します" & vbCrLf)
                reason = ""

                ' The common server settings are passed in; per-sender settings are chosen inside
                ' manage_proxy_smtp.
                ret = manage_proxy_smtp(_out_smtpauth,
                                  _out_port,
                                  _out_server,
                                  _out_user,
                                  _out_pass,
                                  received_que,
                                  received_sum,
                                  reason)

                If ret Then
                    MyPrint("(o)メール送信を完了しました" & vbCrLf)
                Else
                    MyPrint("(x)メール送信でエラーが発生しました:" & vbCrLf & reason & vbCrLf)
                End If

                ' The lists are emptied and the queue reset to one free slot, so the next session
                ' starts with nothing queued.
                For i = 0 To received_sum - 1
                    received_que(i).rcpt_address.Clear()
                    received_que(i).send_data.Clear()

                    received_que(i).rcpt_address = Nothing
                    received_que(i).send_data = Nothing
                Next

                received_sum = 0
                received_que = Nothing
                ReDim received_que(0)

                GC.Collect()
            Else
                MyPrint("受信したメッセージが無いためメール送信を行いません" & vbCrLf)
            End If

        Catch ex As Exception
            MyPrint("* " & ex.Message & vbCrLf)
        End Try

    End Sub

    ''' <summary>
    ''' First checks the common settings if any message will use them. Then it checks that every
    ''' message has a sender, recipients and lines, so one bad message stops all sending. Then it
    ''' sends each message in order and stops at the first failure. The result is True only if every
    ''' send succeeded.
    ''' </summary>
    Private Function manage_proxy_smtp(smtpauth As Boolean, port As Integer, server As String, user As String, pass As String, received_que() As MailQue, received_sum As Integer, ByRef reason As String) As Boolean
        Dim obj As Valritia.Mail.SmtpMailMessage
        Dim ret As Boolean = False
        Dim actsmtp As Integer

        Dim common_smtpauth As Boolean = smtpauth
        Dim common_port As Integer = port
        Dim common_server As String = server
        Dim common_user As String = user
        Dim common_pass As String = pass
        Dim use_common_smtp As Boolean

        reason = ""

        ' Outside mode 2 the common server is always used; in mode 2 only when fallback is
        ' allowed. The common server needs a name, plus a user and password when smtpauth is set.
        use_common_smtp = False
        If _out_select_smtp = 2 Then
            If _out_send_common_smtp Then
                use_common_smtp = True
            End If
        Else
            use_common_smtp = True
        End If
        If use_common_smtp Then
            If server = "" Then
                reason = "共用SMTPサーバー名を指定してください" & vbCrLf
                Return False
            Else
                If smtpauth Then
                    If user = "" OrElse pass = "" Then
                        reason = "共用SMTP認証のユーザ名またはパスワードを指定してください" & vbCrLf
                        Return False
                    End If
                End If
            End If
        End If

        ' One message object is reused for every message. Its lists are assigned the queued lists
        ' themselves, not copies.
        obj = New Valritia.Mail.SmtpMailMessage
        Dim idx As Integer

        For idx = 0 To received_sum - 1
            obj.from_address = received_que(idx).from_address
            obj.to_list = received_que(idx).rcpt_address
            obj.data_list = received_que(idx).send_data

            If obj.from_address = "" Then
                ' Positions are 1-based, so the second of three messages appears as "(2/3)".
                reason = "(" & (idx + 1) & "/" & received_sum & ")番目のFromアドレスを指定してください" & vbCrLf
                Return False

            End If
            If obj.to_list.Count = 0 Then
                reason = "(" & (idx + 1) & "/" & received_sum & ")番目のToアドレスを指定してください" & vbCrLf
                Return False


            End If
            If obj.data_list.Count = 0 Then
                reason = "(" & (idx + 1) & "/" & received_sum & ")番目のメッセージを指定してください" & vbCrLf
                Return False
            End If
        Next

        ' Starts with the common settings; each message below may override them.
        Dim smtp As New Valritia.Mail.Smtp


        smtp.SimpleSend = True
        smtp.SmtpPort = port
        smtp.SmtpServer = server
        smtp.sendtimeout = Module1.APPLICATION_DEFAULT_TIMEOUT
        smtp.readtimeout = Module1.APPLICATION_DEFAULT_TIMEOUT
        smtp.AuthUserName = user
        smtp.AuthPassword = pass

        If smtpauth Then
            smtp.AuthMethod = Valritia.Mail.Smtp.SmtpAuthMethod.Plain
        Else
            smtp.AuthMethod = Valritia.Mail.Smtp.SmtpAuthMethod.None
        End If

        ret = False
        For idx = 0 To received_sum - 1
            obj.from_address = received_que(idx).from_address
            obj.to_list = received_que(idx).rcpt_address
            obj.data_list = received_que(idx).send_data

            ' The common values are restored every pass, because the previous pass may have
            ' replaced them with a per-sender entry.
            smtpauth = common_smtpauth
            port = common_port
            server = common_server
            user = common_user
            pass = common_pass

            If _out_select_smtp = 2 Then
                ' In mode 2 the server comes from the sender's _smtplist entry. A sender with no
                ' entry fails the run unless common fallback is on.
                actsmtp = Module1.get_smtp_idx_from_email(received_que(idx).from_address, _smtplist)
                If 0 <= actsmtp Then
                    '送信SMTP取得
                    smtpauth = _smtplist.Item(actsmtp).smtpauth
                    port = _smtplist.Item(actsmtp).port
                    server = _smtplist.Item(actsmtp).server
                    user = _smtplist.Item(actsmtp).user
                    pass = _smtplist.Item(actsmtp).pass
                Else
                    If _out_send_common_smtp Then
                        '共通SMTPを使用
                    Else
                        'NG
                        MyPrint("(x)失敗" & vbCrLf)
                        reason = "(" & (idx + 1) & "/" & received_sum & ")番目のメッセージの送信に失敗しました(SMTPサーバ設定なし)" & vbCrLf & smtp.message & vbCrLf
                        ret = False
                        Exit For
                    End If
                End If
            End If

            If smtpauth Then
                smtp.AuthMethod = Valritia.Mail.Smtp.SmtpAuthMethod.Plain
            Else
                smtp.AuthMethod = Valritia.Mail.Smtp.SmtpAuthMethod.None
            End If
            smtp.SmtpPort = port
            smtp.SmtpServer = server
            smtp.AuthUserName = user
            smtp.AuthPassword = pass


            MyPrint("(" & (idx + 1) & "/" & received_sum & ")番目のメッセージの送信:" & smtp.SmtpServer & "に接続中" & vbCrLf)


            ' A new connection is opened for each message and closed right after its send.
            If smtp.connect() Then
                MyPrint("(" & (idx + 1) & "/" & received_sum & ")番目のメッセージを送信中...")

                smtp.AuthCheck = False
                ' rcpt_to is cleared before every Send and printed after a successful one.
                smtp.rcpt_to = ""
                ret = smtp.Send(obj)
                smtp.disconnect()

                If ret = False Then
                    MyPrint("(x)失敗" & vbCrLf)
                    reason = "(" & (idx + 1) & "/" & received_sum & ")番目のメッセージの送信に失敗しました" & vbCrLf & smtp.message & vbCrLf
                    Exit For
                End If
                MyPrint("(o)完了" & vbCrLf)
                MyPrint("(" & (idx + 1) & "/" & received_sum & ")番目のメッセージの送信先メールアドレス:" & smtp.rcpt_to & vbCrLf)
                '正常終了

            Else
                ' A failed connect names the server and port tried, and ends the run.
                reason = "(" & (idx + 1) & "/" & received_sum & ")番目のメッセージ送信においてSMTPサーバ(" & smtp.SmtpServer & ")に接続できませんでした" & vbCrLf &
                    "(" & smtp.SmtpPort & "番ポートがネットワークにより遮断されている可能性があります)"
                reason = reason & vbCrLf & smtp.message & vbCrLf

                ret = False
                Exit For
            End If
        Next


        ' Holds the result of the last send, which is True only if the loop finished without a
        ' failure.
        Return ret
    End Function


End Class

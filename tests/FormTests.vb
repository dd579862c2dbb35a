Imports System.Net
Imports System.Net.Sockets

Public Class FormTests

    <Fact>
    Public Sub Splash_closes_itself_then_the_main_window_shows_stopped()
        Dim splash As New FrmSplash
        ' ShowDialog returns only after Timer1_Tick closes the splash. A form closed after
        ' ShowDialog is hidden, not disposed, so its labels can still be read.
        splash.ShowDialog()
        Assert.Equal(ApplicationFullName, splash.Label1.Text)
        Assert.Contains(ApplicationVersion, splash.Label2.Text)

        Dim f As Form1 = open_form("")
        Try
            Assert.True(f.Visible)
            ' The empty INI has no autostart, so the status label shows the stopped text.
            Assert.Equal("停止中", f.Label1.Text)
        Finally
            close_form(f)
        End Try
    End Sub

    <Fact>
    Public Sub Start_and_stop_switch_listening_and_refuse_a_second_time()
        Dim port As Integer = free_port()
        Dim f As Form1 = open_form(ini("[client]", "port=" & port))
        Try
            f.Button1.PerformClick()
            ' Listening starts off the UI thread, so the log is waited for before the label and
            ' the log are checked.
            wait_log(f, "Listen Start")
            Assert.Equal("待受中", f.Label1.Text)
            Assert.Contains("Socket Created" & vbCrLf & "Bind OK" & vbCrLf & "Listen Start", log_text(f))

            f.Button1.PerformClick()
            ' A second start while listening is refused with a log line only.
            Assert.Contains("(x)サービスは既に起動しています", log_text(f))

            f.Button2.PerformClick()
            Assert.Equal("停止中", f.Label1.Text)
            ' The port is free again.
            Dim again As New TcpListener(IPAddress.Any, port)
            ' Start throws SocketException if the port is still bound, so this proves Button2
            ' released it.
            again.Start()
            again.Stop()

            f.Button2.PerformClick()
            Assert.Contains("(x)サービスは起動していません", log_text(f))
        Finally
            close_form(f)
        End Try
    End Sub

    <Fact>
    Public Sub Start_on_a_port_in_use_fails_with_its_message()
        ' Port 0 lets the system choose a free port, read back from LocalEndpoint, so Form1 is
        ' pointed at a port that is already taken.
        Dim busy As New TcpListener(IPAddress.Any, 0)
        busy.Start()
        Dim f As Form1 = open_form(ini("[client]", "port=" & CType(busy.LocalEndpoint, IPEndPoint).Port))
        Try
            f.Button1.PerformClick()
            wait_log(f, "* 起動に失敗しました")
            ' The service thread ends with a message box.
            pump_until(AddressOf close_message_box)
            ' Once the box is closed the service thread can end, so the label is awaited rather
            ' than read at once.
            pump_until(Function() f.Label1.Text = "停止中")
            Assert.Equal("停止中", f.Label1.Text)
            Assert.False(f.clsServer.isRunning)
        Finally
            ' Stopped in Finally so the port is released even when an assertion fails.
            busy.Stop()
            close_form(f)
        End Try
    End Sub

    <Fact>
    Public Sub Settings_are_read_from_pf4ts_ini_at_start()
        Dim port As Integer = free_port()
        ' autostart=1 starts listening on open, so no button is pressed. Profile 2 sets only
        ' use_flag2 and from_email2, and the asserts check that each value reaches clsServer.
        Dim f As Form1 = open_form(ini("[common]", "autostart=1",
            "[client]", "port=" & port, "ip=127.0.0.1,127.0.0.2",
            "[server]", "smtpauth=0", "port=2600", "host=localhost", "user=u", "pass=p", "select_smtp=2", "send_common_smtp=1",
            "[log]", "disp_command=0", "disp_body=1", "disp_debug=1",
            "[smtp]", "sum=2", "use_flag1=1", "smtpauth1=1", "port1=2601", "server1=s1", "user1=u1", "pass1=p1", "from_email1=a@x.org", "comment1=first",
            "use_flag2=0", "from_email2=b@x.org"))
        Try
            wait_log(f, "Listen Start")
            Dim s As ClassServer = f.clsServer
            Assert.True(s.isRunning)

            Assert.Equal(port, s.in_port)
            Assert.Equal("127.0.0.1,127.0.0.2", s.in_ip)
            Assert.False(s.out_smtpauth)
            Assert.Equal(2600, s.out_port)
            Assert.Equal("localhost", s.out_server)
            Assert.Equal("u", s.out_user)
            Assert.Equal("p", s.out_pass)
            Assert.Equal(2, s.out_select_smtp)
            Assert.True(s.out_send_common_smtp)
            Assert.False(s.disp_command)
            Assert.True(s.disp_body)
            Assert.True(s.disp_debug)

            Assert.Equal(2, s.smtplist.Count)
            Dim first As SmtpStruct = s.smtplist(0)
            Assert.True(first.use_flag AndAlso first.smtpauth)
            Assert.Equal(2601, first.port)
            ' Joining the five strings checks them in one assertion, and a failure shows them all.
            Assert.Equal("s1 u1 p1 a@x.org first", String.Join(" ", first.server, first.user, first.pass, first.from_email, first.comment))
            Assert.False(s.smtplist(1).use_flag)
            Assert.Equal("b@x.org", s.smtplist(1).from_email)
        Finally
            close_form(f)
        End Try
    End Sub

    <Fact>
    Public Sub Log_window_shows_the_service_log_as_the_log_options_choose()
        Dim port As Integer = free_port()
        Dim f As Form1 = open_form(ini("[common]", "autostart=1", "[client]", "port=" & port,
            "[log]", "disp_command=1", "disp_body=0", "disp_debug=0"))
        Try
            f.ログ表示LToolStripMenuItem.PerformClick()
            Assert.True(f.frm_log.Visible)

            ' disp_command=1 logs received lines with "R < ", disp_body=0 keeps the DATA text out,
            ' and disp_debug=0 keeps "(debug)" lines out.
            talk(port, "HELO t", "MAIL FROM:<a@x.org>", "RCPT TO:<b@x.org>", "DATA", "secret body line", ".")
            ' The session runs on the service thread, so the disconnect line is awaited before the
            ' log is read.
            wait_log(f, "接続を切断しました")
            Assert.Contains("R < HELO t", log_text(f))
            Assert.DoesNotContain("secret body line", log_text(f))
            Assert.DoesNotContain("(debug)", log_text(f))

            ' Closing only hides it, so the menu can show it again.
            f.frm_log.Close()
            ' Close called from code also reports CloseReason.UserClosing, so FrmLog's handler
            ' cancels it and hides the window.
            Assert.False(f.frm_log.Visible)
            Assert.False(f.frm_log.IsDisposed)
        Finally
            close_form(f)
        End Try
    End Sub

    <Fact>
    Public Sub Version_window_shows_copyright_and_version_from_both_menus()
        Dim f As Form1 = open_form("")
        Try
            ' This item and the one pressed later show the same frm_version instance.
            f.バージョンVToolStripMenuItem.PerformClick()
            Assert.True(f.frm_version.Visible)
            Assert.Equal(ApplicationCopyright, f.frm_version.Label2.Text)
            Assert.Equal("Version" & ApplicationVersion, f.frm_version.Label3.Text)

            f.frm_version.Close()
            ' FrmVersion_FormClosing has hidden the window, so the second menu can show the same
            ' instance again.
            Assert.False(f.frm_version.Visible)
            f.バージョンToolStripMenuItem.PerformClick()
            Assert.True(f.frm_version.Visible)
        Finally
            close_form(f)
        End Try
    End Sub

    <Fact>
    Public Sub Tray_menus_hide_restore_and_exit_the_main_window()
        Dim f As Form1 = open_form("")
        Try
            ' Minimising goes through the window manager.
            f.最小化ToolStripMenuItem.PerformClick()
            ' Hiding is asynchronous here, so messages are pumped until Visible turns False or the
            ' limit passes.
            pump_until(Function() Not f.Visible, 5)
            Assert.False(f.Visible)
            Assert.False(f.ShowInTaskbar)

            f.表示ToolStripMenuItem.PerformClick()
            ' Under Mono, when the window manager has iconified the hidden window, its late state
            ' hides the window again on the first restore; the second one shows it.
            If Not f.Visible Then
                ' The condition never holds, so this only pumps messages for the full limit,
                ' letting the late state arrive before the second restore.
                pump_until(Function() False, 1)
                f.表示ToolStripMenuItem.PerformClick()
            End If
            Assert.True(f.Visible)
            Assert.Equal(FormWindowState.Normal, f.WindowState)

            ' The title bar's close goes to the tray.
            f.Close()
            pump_until(Function() Not f.Visible, 5)
            Assert.False(f.Visible)
            ' The form is not disposed, which shows the close was turned into hiding.
            Assert.False(f.IsDisposed)

            f.終了ToolStripMenuItem.PerformClick()
            ' The exit item really closes the form, and this is seen once pumping has let it be
            ' disposed.
            pump_until(Function() f.IsDisposed, 5)
            Assert.True(f.IsDisposed)
        Finally
            close_form(f)
        End Try
    End Sub

End Class

' Main window that keeps every setting in the config_keys Hashtable and drives a ClassServer
' instance from it. Form1_Load fills in defaults first, then load_profile overlays values from an
' ini file next to the application, then apply_config copies the table into clsServer's fields
' along with a list of numbered SMTP profiles. The two buttons and the autostart setting switch
' clsServer.isRunning on or off. Closing the window only minimizes it to the notification icon,
' unless the exit menu item, an application exit, Task Manager or a Windows shutdown closes it.
Imports System.IO

Public Class Form1
    Public frm_version As FrmVersion
    Public frm_log As FrmLog
    Public clsServer As ClassServer
    Public config_keys As New Hashtable
    Public force_exit As Boolean = False

    ''' <summary>
    ''' Fixed keys read in the first ini pass; each needs a matching default in Form1_Load, and its
    ''' suffix matches the cast apply_config applies to it.
    ''' </summary>
    Public Function get_config_keys() As String()
        Dim keys() As String = { _
         "common.autostart.bool", _
         "common.minimum.bool", _
         "client.port.int", _
         "client.ip.str", _
         "server.smtpauth.bool", _
         "server.port.int", _
         "server.host.str", _
         "server.user.str", _
         "server.pass.str", _
         "server.select_smtp.int", _
         "server.send_common_smtp.bool", _
         "smtp.sum.int", _
         "log.disp_command.bool", _
         "log.disp_body.bool", _
         "log.disp_debug.bool"}

        Return keys
    End Function

    ''' <summary>
    ''' True shows the label in green with the listening text, False in dark red with the stopped
    ''' text; Form1_Load calls it with False.
    ''' </summary>
    Public Sub disp_mode(ByVal mode As Boolean)
        If mode Then
            Label1.BackColor = SystemColors.GrayText
            Label1.ForeColor = Color.LawnGreen
            Label1.Text = "待受中"
        Else
            Label1.BackColor = SystemColors.GrayText
            Label1.ForeColor = Color.DarkRed
            Label1.Text = "停止中"
        End If
    End Sub

    Public Sub load_profile()
        Dim file_path As String = Path.Combine(ApplicationPath, ApplicationName & ".ini")
        ' No ini file leaves the defaults from Form1_Load untouched.
        If Not File.Exists(file_path) Then
            Return
        End If

        Dim keys As String() = get_config_keys()
        ' Two passes are needed: this first read may supply smtp.sum.int, which decides which
        ' numbered profile keys the second read asks for.
        If read_ini_file(file_path, keys, config_keys) = False Then
            Return
        End If

        ' Stays at the default -1 unless the ini gives a count, so with no count no profile keys
        ' are built or read.
        Dim smtp_sum As Integer = CInt(config_keys("smtp.sum.int"))
        If 0 < smtp_sum Then
            Dim keys_per_profile As Integer = 8

            ' Eight keys per profile, numbered from 1. For example, smtp.sum.int = 3 gives 24
            ' keys, indices 0 to 23. The eight assignments below must stay in step with
            ' keys_per_profile.
            Dim smtp_keys((smtp_sum * keys_per_profile) - 1) As String

            Dim s As Integer = 0
            For i As Integer = 1 To smtp_sum
                smtp_keys(s) = "smtp.use_flag" & i & ".bool" : s += 1
                smtp_keys(s) = "smtp.smtpauth" & i & ".bool" : s += 1
                smtp_keys(s) = "smtp.port" & i & ".int" : s += 1
                smtp_keys(s) = "smtp.server" & i & ".str" : s += 1
                smtp_keys(s) = "smtp.user" & i & ".str" : s += 1
                smtp_keys(s) = "smtp.pass" & i & ".str" : s += 1
                smtp_keys(s) = "smtp.from_email" & i & ".str" : s += 1
                smtp_keys(s) = "smtp.comment" & i & ".str" : s += 1
            Next

            If read_ini_file(file_path, smtp_keys, config_keys) = False Then
                Return
            End If
        End If
    End Sub

    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' force_exit is set only by the exit menu handler, so that path and the system-driven
        ' close reasons fall through to the real close.
        If force_exit Then
            'not cancel
        ElseIf e.CloseReason = CloseReason.ApplicationExitCall _
        OrElse e.CloseReason = CloseReason.TaskManagerClosing _
        OrElse e.CloseReason = CloseReason.WindowsShutDown Then
            'not cancel
        Else
            ' Cancelling the close keeps the process and notification icon alive and sends the
            ' window to the tray instead.
            e.Cancel = True
            Me.WindowState = FormWindowState.Minimized
            after_minimize()
            Return
        End If

        ' Hidden on a real close so the icon does not stay in the notification area after the form
        ' is gone.
        NotifyIcon1.Visible = False
    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        disp_mode(False)

        ' The version and log forms are created once here and reused; the menu handlers only call
        ' Show on them, and set_version and disp_msg need them to exist.
        frm_version = New FrmVersion
        frm_version.p_form = Me
        set_version()

        frm_log = New FrmLog
        frm_log.p_form = Me
        frm_log.clear_log()

        config_keys("common.autostart.bool") = False
        config_keys("common.minimum.bool") = False
        config_keys("client.port.int") = APPLICATION_DEFAULT_SMTP_PORT
        config_keys("client.ip.str") = ""
        config_keys("server.smtpauth.bool") = True
        config_keys("server.port.int") = APPLICATION_DEFAULT_SUBMISSION_PORT
        config_keys("server.host.str") = ""
        config_keys("server.user.str") = ""
        config_keys("server.pass.str") = ""
        config_keys("server.select_smtp.int") = 1
        config_keys("server.send_common_smtp.bool") = False
        ' -1 makes load_profile and apply_config skip the profile loops, so with no count
        ' clsServer gets an empty profile list.
        config_keys("smtp.sum.int") = -1
        config_keys("log.disp_command.bool") = True
        config_keys("log.disp_body.bool") = False
        config_keys("log.disp_debug.bool") = False

        load_profile()

        ' Must come after load_profile and before apply_config, because apply_config writes
        ' straight into clsServer's fields.
        clsServer = New ClassServer(Me)

        apply_config()

        ' Runs after apply_config so the server already holds the loaded ports, host and profiles
        ' when it is switched on.
        If CBool(config_keys("common.autostart.bool")) Then
            clsServer.isRunning = True
        End If

        If CBool(config_keys("common.minimum.bool")) Then
            Me.WindowState = FormWindowState.Minimized
        End If

        NotifyIcon1.Text = ApplicationFullName & " " & ApplicationVersion
    End Sub

    ''' <summary>
    ''' Hands config_keys to clsServer: at start, and again after the settings dialog's OK.
    ''' </summary>
    Friend Sub apply_config()
        clsServer.in_port = CInt(config_keys("client.port.int"))
        clsServer.in_ip = CStr(config_keys("client.ip.str"))

        clsServer.out_smtpauth = CBool(config_keys("server.smtpauth.bool"))
        clsServer.out_port = CInt(config_keys("server.port.int"))
        clsServer.out_server = CStr(config_keys("server.host.str"))
        clsServer.out_user = CStr(config_keys("server.user.str"))
        clsServer.out_pass = CStr(config_keys("server.pass.str"))
        clsServer.out_select_smtp = CInt(config_keys("server.select_smtp.int"))
        clsServer.out_send_common_smtp = CBool(config_keys("server.send_common_smtp.bool"))

        clsServer.disp_command = CBool(config_keys("log.disp_command.bool"))
        clsServer.disp_body = CBool(config_keys("log.disp_body.bool"))
        clsServer.disp_debug = CBool(config_keys("log.disp_debug.bool"))

        ' Profile i reads the keys load_profile built for that i; for example, with sum = 2 it
        ' reads smtp.port1.int and then smtp.port2.int.
        Dim sum As Integer = CInt(config_keys("smtp.sum.int"))
        Dim SmtpList As New List(Of SmtpStruct)
        If 0 < sum Then
            For i As Integer = 1 To sum
                Dim data As New SmtpStruct

                data.use_flag = CBool(config_keys("smtp.use_flag" & i & ".bool"))
                data.smtpauth = CBool(config_keys("smtp.smtpauth" & i & ".bool"))
                data.port = CInt(config_keys("smtp.port" & i & ".int"))
                data.server = CStr(config_keys("smtp.server" & i & ".str"))
                data.user = CStr(config_keys("smtp.user" & i & ".str"))
                data.pass = CStr(config_keys("smtp.pass" & i & ".str"))
                data.from_email = CStr(config_keys("smtp.from_email" & i & ".str"))
                data.comment = CStr(config_keys("smtp.comment" & i & ".str"))
                data.load_flag = False

                SmtpList.Add(data)
            Next
        End If
        ' The list is replaced as a whole on each call, so profiles dropped from config_keys also
        ' disappear from clsServer.
        clsServer.smtplist = SmtpList
    End Sub

    Public Sub disp_msg(ByVal msg As String)
        ' frm_log must already exist, which Form1_Load ensures before anything else runs.
        Me.frm_log.AppendText(msg)
    End Sub

    ''' <summary>
    ''' Two menu items share this handler and show the same FrmVersion instance.
    ''' </summary>
    Private Sub バージョンVToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles バージョンVToolStripMenuItem.Click, _
        バージョンToolStripMenuItem.Click

        Me.frm_version.Show()
    End Sub

    Friend Sub set_version()
        Me.frm_version.Label2.Text = ApplicationCopyright
        Me.frm_version.Label3.Text = "Version" & ApplicationVersion
    End Sub

    Private Sub 終了XToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 終了XToolStripMenuItem.Click, _
        終了ToolStripMenuItem.Click

        ' Must be set before Close so FormClosing does not cancel and minimize.
        Me.force_exit = True
        Me.Close()
    End Sub

    Private Sub 設定ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 設定ToolStripMenuItem.Click
        Dim f As New FrmConfig
        ' The dialog gets this form so that it can reach config_keys and apply_config.
        f._p_form = Me
        f.ShowDialog()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        clsServer.isRunning = True
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        clsServer.isRunning = False
    End Sub

    Private Sub ログ表示LToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ログ表示LToolStripMenuItem.Click
        Me.frm_log.Show()
    End Sub

    ''' <summary>
    ''' Called from Resize, the close handler, the minimize menu and active_form. When minimized, it
    ''' hides the window and its taskbar entry and disables the minimize menu item; in any other
    ''' state it re-enables that item.
    ''' </summary>
    Private Sub after_minimize()
        If Me.WindowState = FormWindowState.Minimized Then
            Me.Visible = False
            Me.ShowInTaskbar = False
            Me.Hide()

            Me.最小化ToolStripMenuItem.Enabled = False
        Else
            Me.最小化ToolStripMenuItem.Enabled = True
        End If
    End Sub

    Private Sub 最小化ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 最小化ToolStripMenuItem.Click, ToolStripMenuItem1.Click
        Me.WindowState = FormWindowState.Minimized

        after_minimize()
    End Sub

    ''' <summary>
    ''' Visible and Normal are set before after_minimize so that it takes its non-minimized branch
    ''' and re-enables the minimize item.
    ''' </summary>
    Private Sub active_form()
        Me.Visible = True
        Me.WindowState = FormWindowState.Normal
        Me.ShowInTaskbar = True
        after_minimize()
        Me.Activate()
    End Sub

    Private Sub 表示ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 表示ToolStripMenuItem.Click
        active_form()
    End Sub

    Private Sub Form1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        after_minimize()
    End Sub

    ''' <summary>
    ''' Double-clicking the tray icon is the way back from the hidden state set by after_minimize.
    ''' </summary>
    Private Sub NotifyIcon1_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles NotifyIcon1.MouseDoubleClick
        active_form()

    End Sub
End Class

Imports System.IO

Public Class FrmConfig
    ''' <summary>
    ''' Must be set before the form is shown: Load reads its config_keys and clsServer.smtplist, and
    ''' OK writes into that same Hashtable and calls its apply_config.
    ''' </summary>
    Public _p_form As Form1

    Private Sub FrmConfig_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim keys As Hashtable = _p_form.config_keys

        CheckBox1.Checked = CBool(keys("common.autostart.bool"))
        CheckBox2.Checked = CBool(keys("common.minimum.bool"))
        ' A missing key gives Nothing, which CBool turns into False and CInt into 0. Setting a
        ' NumericUpDown outside its Minimum to Maximum range throws, so a stored port must fit
        ' that range.
        NumericUpDown1.Value = CInt(keys("client.port.int"))
        TextBox1.Text = CStr(keys("client.ip.str"))
        CheckBox3.Checked = CBool(keys("server.smtpauth.bool"))
        NumericUpDown2.Value = CInt(keys("server.port.int"))
        TextBox2.Text = CStr(keys("server.host.str"))
        TextBox3.Text = CStr(keys("server.user.str"))
        TextBox4.Text = CStr(keys("server.pass.str"))
        ' Only 2 selects RadioButton2. 1, 0 or a missing key all select RadioButton1, and OK
        ' writes back only 1 or 2.
        RadioButton2.Checked = (CInt(keys("server.select_smtp.int")) = 2)
        RadioButton1.Checked = Not RadioButton2.Checked
        CheckBox4.Checked = CBool(keys("server.send_common_smtp.bool"))
        CheckBox5.Checked = CBool(keys("log.disp_command.bool"))
        CheckBox6.Checked = CBool(keys("log.disp_body.bool"))
        CheckBox7.Checked = CBool(keys("log.disp_debug.bool"))

        For Each data As SmtpStruct In _p_form.clsServer.smtplist
            ' The column order here must match the cell indexes 0 to 7 that Button1_Click reads
            ' back.
            DataGridView1.Rows.Add(data.use_flag, data.smtpauth, data.port, data.server, data.user, data.pass, data.from_email, data.comment)
        Next
    End Sub

    ''' <summary>
    ''' OK: refuses two enabled profiles with the same sender address; otherwise writes the values
    ''' into config_keys, saves them to the INI file and hands them to the running ClassServer.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim list As New List(Of SmtpStruct)
        For Each row As DataGridViewRow In DataGridView1.Rows
            ' The grid's blank row for new entries is skipped, so it never becomes an empty
            ' profile.
            If row.IsNewRow Then Continue For

            Dim data As New SmtpStruct
            data.use_flag = CBool(row.Cells(0).Value)
            data.smtpauth = CBool(row.Cells(1).Value)
            ' Val takes the leading digits of the cell text, so "2601" gives 2601, "25x" gives 25
            ' and text without digits gives 0; CInt alone would throw on such text.
            data.port = CInt(Val(row.Cells(2).Value))
            data.server = Convert.ToString(row.Cells(3).Value)
            data.user = Convert.ToString(row.Cells(4).Value)
            data.pass = Convert.ToString(row.Cells(5).Value)
            data.from_email = Convert.ToString(row.Cells(6).Value)
            data.comment = Convert.ToString(row.Cells(7).Value)

            ' The check runs before the row is added, so of two enabled rows with one sender the
            ' later one stops the save. Returning here leaves config_keys, the INI file and the
            ' server untouched.
            If data.use_flag AndAlso is_exist_from_email(data.from_email, list) Then
                MessageBox.Show("送信元メールアドレスが重複しています(" & data.from_email & ")", ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If
            list.Add(data)
        Next

        Dim keys As Hashtable = _p_form.config_keys
        keys("common.autostart.bool") = CheckBox1.Checked
        keys("common.minimum.bool") = CheckBox2.Checked
        keys("client.port.int") = CInt(NumericUpDown1.Value)
        keys("client.ip.str") = TextBox1.Text
        keys("server.smtpauth.bool") = CheckBox3.Checked
        keys("server.port.int") = CInt(NumericUpDown2.Value)
        keys("server.host.str") = TextBox2.Text
        keys("server.user.str") = TextBox3.Text
        keys("server.pass.str") = TextBox4.Text
        keys("server.select_smtp.int") = If(RadioButton2.Checked, 2, 1)
        keys("server.send_common_smtp.bool") = CheckBox4.Checked
        keys("log.disp_command.bool") = CheckBox5.Checked
        keys("log.disp_body.bool") = CheckBox6.Checked
        keys("log.disp_debug.bool") = CheckBox7.Checked

        ' The same per-profile key names that Form1.load_profile reads.
        keys("smtp.sum.int") = list.Count
        ' Profiles are numbered from 1, so list(0) becomes smtp.use_flag1.bool and so on. Keys
        ' numbered above the new count, left from an earlier save, are not removed here.
        For i As Integer = 1 To list.Count
            keys("smtp.use_flag" & i & ".bool") = list(i - 1).use_flag
            keys("smtp.smtpauth" & i & ".bool") = list(i - 1).smtpauth
            keys("smtp.port" & i & ".int") = list(i - 1).port
            keys("smtp.server" & i & ".str") = list(i - 1).server
            keys("smtp.user" & i & ".str") = list(i - 1).user
            keys("smtp.pass" & i & ".str") = list(i - 1).pass
            keys("smtp.from_email" & i & ".str") = list(i - 1).from_email
            keys("smtp.comment" & i & ".str") = list(i - 1).comment
        Next

        ' The file is written before apply_config, so the saved settings and the running ones come
        ' from the same keys.
        write_ini_file(Path.Combine(ApplicationPath, ApplicationName & ".ini"), keys)
        _p_form.apply_config()

        ' On a dialog shown with ShowDialog this closes it; after Show, as in the tests, it only
        ' records the result.
        Me.DialogResult = DialogResult.OK
    End Sub
End Class

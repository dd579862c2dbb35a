''' <summary>
''' Tests drive FrmConfig on a Form1 opened from given INI text. One test edits the fields and the
''' grid and presses OK. It then reads pf4ts.ini and the running clsServer back to see the new
''' values saved and applied. The other enters two enabled profiles with one sender and checks that
''' the refusal leaves the file, the dialog result and the server unchanged. Each test disposes the
''' dialog and closes the form in Finally.
''' </summary>
Public Class ConfigTests

    <Fact>
    Public Sub OK_saves_the_settings_to_pf4ts_ini_and_applies_them()
        Dim f As Form1 = open_form(ini("[client]", "port=2500", "[smtp]", "sum=1", "use_flag1=1", "server1=old", "from_email1=old@x.org"))
        Dim dlg As New FrmConfig
        Try
            dlg._p_form = f
            dlg.Show()
            ' NumericUpDown.Value is a Decimal, hence 2500D; an Integer would not equal it in
            ' Assert.Equal.
            Assert.Equal(2500D, dlg.NumericUpDown1.Value)
            Assert.Equal("old@x.org", dlg.DataGridView1.Rows(0).Cells(6).Value)

            dlg.NumericUpDown1.Value = 2600
            dlg.CheckBox3.Checked = False
            dlg.RadioButton2.Checked = True
            dlg.DataGridView1.Rows.Add(True, True, "2601", "localhost", "u2", "p2", "new@x.org", "second")
            dlg.Button1.PerformClick()
            Assert.Equal(DialogResult.OK, dlg.DialogResult)

            Dim ht As New Hashtable
            ' read_ini_file is given the names to read, so the profile keys checked below are
            ' appended to the fixed list.
            Dim keys() As String = f.get_config_keys().Concat({"smtp.from_email1.str", "smtp.use_flag2.bool", "smtp.port2.int", "smtp.from_email2.str"}).ToArray()
            Assert.True(read_ini_file(Path.Combine(ApplicationPath, "pf4ts.ini"), keys, ht))
            Assert.Equal(2600, ht("client.port.int"))
            Assert.Equal(False, ht("server.smtpauth.bool"))
            Assert.Equal(2, ht("server.select_smtp.int"))
            Assert.Equal(2, ht("smtp.sum.int"))
            Assert.Equal("old@x.org", ht("smtp.from_email1.str"))
            Assert.Equal(True, ht("smtp.use_flag2.bool"))
            Assert.Equal(2601, ht("smtp.port2.int"))
            Assert.Equal("new@x.org", ht("smtp.from_email2.str"))

            ' Applied without a restart.
            Assert.Equal(2600, f.clsServer.in_port)
            Assert.Equal(2, f.clsServer.out_select_smtp)
            Assert.Equal("new@x.org", f.clsServer.smtplist(1).from_email)
        Finally
            dlg.Dispose()
            close_form(f)
        End Try
    End Sub

    <Fact>
    Public Sub Two_enabled_profiles_with_one_sender_are_refused_and_nothing_is_saved()
        Dim text As String = ini("[client]", "port=2500")
        Dim f As Form1 = open_form(text)
        Dim dlg As New FrmConfig
        Dim refused As Boolean = False
        Try
            dlg._p_form = f
            dlg.Show()
            dlg.DataGridView1.Rows.Add(True, False, "25", "a", "", "", "same@x.org", "")
            dlg.DataGridView1.Rows.Add(True, False, "25", "b", "", "", "same@x.org", "")

            ' The refusal is a message box: close it from a timer of this thread.
            Using t As New System.Windows.Forms.Timer With {.Interval = 200}
                ' MessageBox.Show inside PerformClick runs its own message loop on this thread, so
                ' this Windows Forms timer still ticks and can close the box. Or keeps refused
                ' True once a close succeeds.
                AddHandler t.Tick, Sub() refused = refused Or close_message_box()
                t.Start()
                dlg.Button1.PerformClick()
            End Using

            Assert.True(refused)
            Assert.NotEqual(DialogResult.OK, dlg.DialogResult)
            ' Comparing the whole file text with what open_form got shows that nothing was
            ' written.
            Assert.Equal(text, File.ReadAllText(Path.Combine(ApplicationPath, "pf4ts.ini")))
            Assert.Empty(f.clsServer.smtplist)
        Finally
            dlg.Dispose()
            close_form(f)
        End Try
    End Sub

End Class

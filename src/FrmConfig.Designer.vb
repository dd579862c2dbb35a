<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmConfig
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox
        Me.CheckBox2 = New System.Windows.Forms.CheckBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.NumericUpDown1 = New System.Windows.Forms.NumericUpDown
        Me.Label2 = New System.Windows.Forms.Label
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.CheckBox3 = New System.Windows.Forms.CheckBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.NumericUpDown2 = New System.Windows.Forms.NumericUpDown
        Me.Label4 = New System.Windows.Forms.Label
        Me.TextBox2 = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.TextBox3 = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.TextBox4 = New System.Windows.Forms.TextBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.RadioButton1 = New System.Windows.Forms.RadioButton
        Me.RadioButton2 = New System.Windows.Forms.RadioButton
        Me.CheckBox4 = New System.Windows.Forms.CheckBox
        Me.DataGridView1 = New System.Windows.Forms.DataGridView
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.CheckBox5 = New System.Windows.Forms.CheckBox
        Me.CheckBox6 = New System.Windows.Forms.CheckBox
        Me.CheckBox7 = New System.Windows.Forms.CheckBox
        Me.Button1 = New System.Windows.Forms.Button
        Me.Button2 = New System.Windows.Forms.Button
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDown2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'CheckBox1
        '
        Me.CheckBox1.Location = New System.Drawing.Point(12, 10)
        Me.CheckBox1.Size = New System.Drawing.Size(220, 20)
        Me.CheckBox1.Text = "起動時に待受を開始する"
        '
        'CheckBox2
        '
        Me.CheckBox2.Location = New System.Drawing.Point(240, 10)
        Me.CheckBox2.Size = New System.Drawing.Size(220, 20)
        Me.CheckBox2.Text = "最小化して起動する"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(12, 42)
        Me.Label1.Size = New System.Drawing.Size(150, 18)
        Me.Label1.Text = "待受ポート"
        '
        'NumericUpDown1
        '
        Me.NumericUpDown1.Location = New System.Drawing.Point(170, 40)
        Me.NumericUpDown1.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
        Me.NumericUpDown1.Size = New System.Drawing.Size(80, 19)
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(12, 70)
        Me.Label2.Size = New System.Drawing.Size(150, 18)
        Me.Label2.Text = "許可するIP(カンマ区切り)"
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(170, 68)
        Me.TextBox1.Size = New System.Drawing.Size(370, 19)
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.CheckBox3)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.NumericUpDown2)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.TextBox2)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.TextBox3)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.TextBox4)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 98)
        Me.GroupBox1.Size = New System.Drawing.Size(528, 80)
        Me.GroupBox1.Text = "共用SMTPサーバー"
        '
        'CheckBox3
        '
        Me.CheckBox3.Location = New System.Drawing.Point(10, 20)
        Me.CheckBox3.Size = New System.Drawing.Size(100, 20)
        Me.CheckBox3.Text = "SMTP認証"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(120, 22)
        Me.Label3.Size = New System.Drawing.Size(50, 18)
        Me.Label3.Text = "ポート"
        '
        'NumericUpDown2
        '
        Me.NumericUpDown2.Location = New System.Drawing.Point(170, 20)
        Me.NumericUpDown2.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
        Me.NumericUpDown2.Size = New System.Drawing.Size(70, 19)
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(250, 22)
        Me.Label4.Size = New System.Drawing.Size(60, 18)
        Me.Label4.Text = "サーバー"
        '
        'TextBox2
        '
        Me.TextBox2.Location = New System.Drawing.Point(310, 20)
        Me.TextBox2.Size = New System.Drawing.Size(205, 19)
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(10, 50)
        Me.Label5.Size = New System.Drawing.Size(60, 18)
        Me.Label5.Text = "ユーザー"
        '
        'TextBox3
        '
        Me.TextBox3.Location = New System.Drawing.Point(70, 48)
        Me.TextBox3.Size = New System.Drawing.Size(170, 19)
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(250, 50)
        Me.Label6.Size = New System.Drawing.Size(60, 18)
        Me.Label6.Text = "パスワード"
        '
        'TextBox4
        '
        Me.TextBox4.Location = New System.Drawing.Point(310, 48)
        Me.TextBox4.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TextBox4.Size = New System.Drawing.Size(205, 19)
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.RadioButton1)
        Me.GroupBox2.Controls.Add(Me.RadioButton2)
        Me.GroupBox2.Controls.Add(Me.CheckBox4)
        Me.GroupBox2.Controls.Add(Me.DataGridView1)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 184)
        Me.GroupBox2.Size = New System.Drawing.Size(528, 220)
        Me.GroupBox2.Text = "送信するSMTPサーバー"
        '
        'RadioButton1
        '
        Me.RadioButton1.Location = New System.Drawing.Point(10, 18)
        Me.RadioButton1.Size = New System.Drawing.Size(130, 20)
        Me.RadioButton1.Text = "共用SMTPサーバー"
        '
        'RadioButton2
        '
        Me.RadioButton2.Location = New System.Drawing.Point(140, 18)
        Me.RadioButton2.Size = New System.Drawing.Size(160, 20)
        Me.RadioButton2.Text = "送信元アドレスで選ぶ"
        '
        'CheckBox4
        '
        Me.CheckBox4.Location = New System.Drawing.Point(300, 18)
        Me.CheckBox4.Size = New System.Drawing.Size(220, 20)
        Me.CheckBox4.Text = "該当なしは共用SMTPサーバー"
        '
        'DataGridView1
        '
        Me.DataGridView1.Columns.Add(New System.Windows.Forms.DataGridViewCheckBoxColumn With {.HeaderText = "使用"})
        Me.DataGridView1.Columns.Add(New System.Windows.Forms.DataGridViewCheckBoxColumn With {.HeaderText = "認証"})
        Me.DataGridView1.Columns.Add("port", "ポート")
        Me.DataGridView1.Columns.Add("server", "サーバー")
        Me.DataGridView1.Columns.Add("user", "ユーザー")
        Me.DataGridView1.Columns.Add("pass", "パスワード")
        Me.DataGridView1.Columns.Add("from_email", "送信元アドレス")
        Me.DataGridView1.Columns.Add("comment", "コメント")
        Me.DataGridView1.Location = New System.Drawing.Point(10, 44)
        Me.DataGridView1.Size = New System.Drawing.Size(508, 166)
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.CheckBox5)
        Me.GroupBox3.Controls.Add(Me.CheckBox6)
        Me.GroupBox3.Controls.Add(Me.CheckBox7)
        Me.GroupBox3.Location = New System.Drawing.Point(12, 410)
        Me.GroupBox3.Size = New System.Drawing.Size(528, 46)
        Me.GroupBox3.Text = "ログ表示"
        '
        'CheckBox5
        '
        Me.CheckBox5.Location = New System.Drawing.Point(10, 18)
        Me.CheckBox5.Size = New System.Drawing.Size(100, 20)
        Me.CheckBox5.Text = "コマンド"
        '
        'CheckBox6
        '
        Me.CheckBox6.Location = New System.Drawing.Point(120, 18)
        Me.CheckBox6.Size = New System.Drawing.Size(100, 20)
        Me.CheckBox6.Text = "本文"
        '
        'CheckBox7
        '
        Me.CheckBox7.Location = New System.Drawing.Point(230, 18)
        Me.CheckBox7.Size = New System.Drawing.Size(100, 20)
        Me.CheckBox7.Text = "デバッグ"
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(384, 466)
        Me.Button1.Size = New System.Drawing.Size(75, 25)
        Me.Button1.Text = "OK"
        '
        'Button2
        '
        Me.Button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button2.Location = New System.Drawing.Point(465, 466)
        Me.Button2.Size = New System.Drawing.Size(75, 25)
        Me.Button2.Text = "キャンセル"
        '
        'FrmConfig
        '
        Me.AcceptButton = Me.Button1
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Button2
        Me.ClientSize = New System.Drawing.Size(552, 500)
        Me.Controls.Add(Me.CheckBox1)
        Me.Controls.Add(Me.CheckBox2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.NumericUpDown1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Button2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmConfig"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "設定"
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDown2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents NumericUpDown1 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents CheckBox3 As System.Windows.Forms.CheckBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents NumericUpDown2 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents TextBox4 As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton2 As System.Windows.Forms.RadioButton
    Friend WithEvents CheckBox4 As System.Windows.Forms.CheckBox
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents CheckBox5 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox6 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox7 As System.Windows.Forms.CheckBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button

End Class

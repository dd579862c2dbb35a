Public Class FrmSplash

    Private Sub FrmSplash_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Label1.Text = ApplicationFullName
        Label2.Text = "Version" & ApplicationVersion
        Timer1.Start()
    End Sub

    ''' <summary>
    ''' Closes itself so that Main goes on from ShowDialog to Form1.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Timer1.Stop()
        Me.Close()
    End Sub
End Class

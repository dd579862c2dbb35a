Public Class FrmVersion
    Public p_form As Form1

    ''' <summary>
    ''' Form1 keeps this one instance and shows it again, so the user's close only hides it.
    ''' </summary>
    Private Sub FrmVersion_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Me.Hide()
        End If
    End Sub
End Class

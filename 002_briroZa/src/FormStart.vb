''' <summary>
''' Start-up form whose Load handler sets its caption to g_APPName.
''' </summary>
Public Class FormStart

    Private Sub FormStart_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me.Text = g_APPName
    End Sub
End Class

Option Strict Off
Option Explicit On 

Imports System
Imports System.Security

Public Class FormE

    Private Sub FormE_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The form starts from the globals g_strUser and g_strPass, which Button2 writes back.
        Me.TextBox1.Text = g_strUser
        Me.TextBox2.Text = g_strPass
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' Save updates the globals first, so the rest of the program sees the new values at once;
        ' the user name is then stored as plain text in Setting1.
        g_strUser = Me.TextBox1.Text
        g_strPass = Me.TextBox2.Text
        My.Settings.Setting1 = g_strUser
        ' The password is kept protected for this Windows user (DPAPI), as Base64.
        My.Settings.Setting2 = Convert.ToBase64String(Cryptography.ProtectedData.Protect(System.Text.Encoding.UTF8.GetBytes(g_strPass), Nothing, Cryptography.DataProtectionScope.CurrentUser))
        Me.Close()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Me.Close()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Trimming reassigns Text, and if that changes it, TextChanged fires and disables Button2
        ' before the check runs.
        Me.TextBox1.Text = Me.TextBox1.Text.Trim
        If Me.TextBox1.Text = "" Then
            Me.TextBox1.Focus()
            Me.Button2.Enabled = True
            Return
        End If
        '// 入力パスワードをSecureStringへ変換
        Dim pass As SecureString
        Dim strPass As String = Me.TextBox2.Text

        Dim c As Char
        ' Process.Start takes the password only as a SecureString, so it is copied in one
        ' character at a time; an empty password gives an empty SecureString.
        pass = New SecureString
        Dim i As Integer
        For i = 0 To strPass.Length - 1
            c = strPass.Chars(i)
            pass.AppendChar(c)
        Next

        Try
            '// "テスト用プログラム" を管理者として実行する
            System.Diagnostics.Process.Start("notepad.exe", "", Me.TextBox1.Text, pass, "")
            Me.Button2.Enabled = True
        Catch ex As Exception
            wbMessageBox(ex.Message, "管理者権限の確認", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try

    End Sub

    Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged
        ' Any edit to the name or password disables Save until the check in Button1 succeeds
        ' again.
        Me.Button2.Enabled = False
    End Sub

    Private Sub TextBox2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox2.TextChanged
        Me.Button2.Enabled = False
    End Sub


    Private Sub FormE_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
    End Sub
End Class

Imports Microsoft.Win32
Imports System.Security.Cryptography
Public Class Form0
    ''' <summary>
    ''' True makes OK check the entry against the stored password before accepting it. False skips
    ''' the check, and OK always stores the entry as the new password.
    ''' </summary>
    Public m_bStart As Boolean = True
    ''' <summary>
    ''' Becomes True only when a start check passes or nothing is stored. When m_bStart is False it
    ''' is never set.
    ''' </summary>
    Public m_bOK As Boolean = False
    ''' <summary>
    ''' Filled at load with either "salt:hash" in Base64, a hex MD5 string, or empty when the key or
    ''' value cannot be read.
    ''' </summary>
    Public m_strSavePass As String
    ''' <summary>
    ''' Wrong entries made while this dialog is open.
    ''' </summary>
    Private m_iCount As Integer = 0
    Private Sub Form0_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        If g_APPName <> "" Then
            Dim strText As String = g_APPName & "　パスワード"
            Me.Text = strText
        End If

        TextBox1.PasswordChar = "*"c
        m_iCount = 0
        Try
            ' Any exception while opening or reading the key leaves the stored value empty, so the
            ' dialog then acts as first-time setup.
            Dim Key As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\STUD\wbWorkSS")
            If Key Is Nothing Then
                m_strSavePass = ""
                GoTo EndPath1
            End If
            m_strSavePass = CStr(Key.GetValue("ProductKey"))
            Key.Close()
            
        Catch ex As Exception
            m_strSavePass = ""
        End Try
EndPath1:
        ' With nothing stored, the label asks for a new password even when m_bStart is True.
        If m_strSavePass = "" Then
            Label1.Text = "新しいパスワード："
        Else
            Label1.Text = CStr(IIf(m_bStart, "パスワード：", "新しいパスワード："))
        End If

    End Sub

    Private Sub Form0_Shown(sender As Object, e As System.EventArgs) Handles MyBase.Shown
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
    End Sub
    Private Sub ButtonOK_Click(sender As System.Object, e As System.EventArgs) Handles ButtonOK.Click
        Dim strPass As String = TextBox1.Text
        Dim bStart As Boolean = False

        Dim strEnc As String
        Dim strOld As String = ""
        Try
            ' Stored as "salt:hash" (Base64), PBKDF2 over the UTF-8 bytes; a start checks with the
            ' stored salt, and a new password gets a new one.
            Dim saved As String() = Split(m_strSavePass, ":")
            ' A 16-byte salt. It is replaced by the decoded stored salt only on a start with a
            ' two-part stored value, so the hash can match the stored one.
            Dim salt(15) As Byte
            If m_bStart AndAlso saved.Length = 2 Then
                salt = Convert.FromBase64String(saved(0))
            Else
                RandomNumberGenerator.Create().GetBytes(salt)
            End If
            ' PBKDF2 with 100000 iterations of SHA-256 gives 32 bytes. The string is comparable to
            ' the stored one only when the stored salt was reused.
            Dim kdf As New Rfc2898DeriveBytes(System.Text.Encoding.UTF8.GetBytes(strPass), salt, 100000, HashAlgorithmName.SHA256)
            strEnc = Convert.ToBase64String(salt) & ":" & Convert.ToBase64String(kdf.GetBytes(32))

            ' An earlier password is stored as the MD5 of its ASCII bytes; it is checked that way
            ' and then stored anew.
            If saved.Length = 1 Then
                Dim src As Byte() = System.Text.Encoding.ASCII.GetBytes(strPass)
                Dim C As New System.Security.Cryptography.MD5CryptoServiceProvider()
                Dim dest As Byte() = C.ComputeHash(src)
                Dim sb As New System.Text.StringBuilder()
                Dim b As Byte
                For Each b In dest
                    sb.Append(b.ToString("x2"))
                Next b
                ' Lowercase hex, 32 characters for the 16-byte digest, to match the earlier stored
                ' form.
                strOld = sb.ToString()
            End If
        Catch ex As Exception
            ' A stored salt that is not valid Base64 ends here, and the dialog stays open.
            wbMessageBox("パスワードを確認できません。", g_APPName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End Try

        ' Exact string comparisons. An empty store or a match in the earlier MD5 form sets bStart,
        ' so the value is rewritten in salted form with the fresh salt.
        If m_bStart Then
            If m_strSavePass = "" Then
                bStart = True
                m_bOK = True
            ElseIf m_strSavePass = strEnc Then
                m_bOK = True
            ElseIf m_strSavePass = strOld Then
                bStart = True
                m_bOK = True
            Else
                ' On the third wrong entry the count reaches 3 and the dialog closes with Cancel.
                ' The first two only return focus to the text box.
                m_iCount += 1
                If m_iCount >= 3 Then
                    Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
                    Me.Close()
                    Exit Sub
                End If
                Me.TextBox1.Focus()
                Exit Sub
            End If
        Else
            bStart = True
        End If

        ' If storing fails, a message is shown but the dialog still closes with OK, and m_bOK
        ' keeps its value.
        If bStart Then
            Try
                Dim Key As RegistryKey = Registry.LocalMachine.CreateSubKey("Software\STUD\wbWorkSS")
                Key.SetValue("ProductKey", strEnc)
                Key.Close()
                g_Log.Print(LL_ERR, "  パスワード変更")
            Catch ex As Exception
                m_iCount = 0
                Dim strMsg = "パスワードを変更できません。"
                wbMessageBox(strMsg, g_APPName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Try
        End If

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub


    Private Sub CheckBox1_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles CheckBox1.CheckedChanged
        If CheckBox1.Checked Then
            ' An empty password character shows the text as typed.
            TextBox1.PasswordChar = ""
        Else
            TextBox1.PasswordChar = "*"c
        End If
    End Sub
End Class

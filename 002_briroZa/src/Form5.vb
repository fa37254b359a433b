''' <summary>
''' メイン画面。起動時のパスワード確認、DB とサーバー設定の準備、編集ロックを行い、
''' ほかのフォームを開く。
''' </summary>
Public Class Form5

    Private Sub Form5_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = g_APPName
        Dim fStart As New FormStart
        fStart.Show()
        Application.DoEvents()

        Dim f0 As New Form0
        f0.m_bStart = True
        f0.ShowDialog()
        If Not f0.m_bOK Then
            ' Three wrong passwords or Cancel end the program.
            fStart.Close()
            Me.Close()
            Exit Sub
        End If

        If Not InitDB() Then g_Log.Print(LL_ERR, " *Form5_Load() InitDB")
        ConnectRefDB()
        URL参照許可KToolStripMenuItem.Visible = g_CALDARA
        Dim bOK As Boolean = LoadServerParam()
        fStart.Close()
        ' Another computer holds the edit lock: the message has been shown, and the program ends.
        If Not bOK Then Me.Close()
    End Sub

    ''' <summary>
    ''' Reads the share's settings and takes the edit lock (edit.inf). With no server set, or one
    ''' that cannot be reached, the console still opens so that 環境設定 can set it. Returns False
    ''' only when another computer holds the lock.
    ''' </summary>
    Private Function LoadServerParam() As Boolean
        If g_ServerName = "" Then Return True
        If Not CheckServer() Then Return True
        InitServerParam()
        LoadParam(g_ServerName, g_ShareName)
        Dim strExec As String = CheckExecControler(g_ServerName, g_ShareName, True, 0, True)
        Return strExec = "" Or strExec = "**"
    End Function

    Private Sub Form5_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        CheckExecControler(g_ServerName, g_ShareName, False, 0, False)
        If Not IsNothing(g_cnRef) Then
            Try
                g_cnRef.Close()
            Catch ex As Exception
            End Try
            g_cnRef = Nothing
        End If
    End Sub

    Private Sub 閉じるCToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles 閉じるCToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub 環境設定EToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles 環境設定EToolStripMenuItem.Click
        Dim f As New Form3
        f.m_strServerName = g_ServerName
        f.m_strShareName = g_ShareName
        f.m_iHold = g_iHold
        f.m_iMode = 0
        f.ShowDialog()

        ' Form3 keeps the names it was given unless OK saved new ones, which are then read again.
        If UCase(f.m_strServerName) <> UCase(g_ServerName) Or UCase(f.m_strShareName) <> UCase(g_ShareName) Then
            CheckExecControler(g_ServerName, g_ShareName, False, 0, False)
        End If
        g_ServerName = f.m_strServerName
        g_ShareName = f.m_strShareName
        g_iHold = f.m_iHold
        If Not LoadServerParam() Then Me.Close()
    End Sub

    Private Sub 管理者権限AToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles 管理者権限AToolStripMenuItem.Click
        Dim f As New FormE
        f.ShowDialog()
    End Sub

    Private Sub URL参照許可KToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles URL参照許可KToolStripMenuItem.Click
        Dim f As New FormK
        f.m_AllowURLList = g_AllowURLList
        If f.ShowDialog() <> DialogResult.OK Then Exit Sub

        ' Written back as LoadParam reads it: [AllowURL] AllowURL000, AllowURL001 ...
        g_AllowURLList = f.m_AllowURLList
        Dim strFile As String = String.Format("\\{0}\{1}\Env\Setting.ini", g_ServerName, g_ShareName)
        WritePrivateProfileString("AllowURL", Nothing, Nothing, strFile)
        For i As Integer = 1 To UBound(g_AllowURLList)
            WritePrivateProfileString("AllowURL", String.Format("AllowURL{0:000}", i - 1), g_AllowURLList(i), strFile)
        Next
    End Sub

    Private Sub パスワード変更PToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles パスワード変更PToolStripMenuItem.Click
        Dim f As New Form0
        f.m_bStart = False
        f.ShowDialog()
    End Sub

    Private Sub 使用記録の検索SToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles 使用記録の検索SToolStripMenuItem.Click
        Call SearchLog()
    End Sub

    Private Sub USBメモリ一覧LToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles USBメモリ一覧LToolStripMenuItem.Click
        Dim f As New Form2
        f.ShowDialog()
        ' 参照 may have left another location's settings in force.
        If g_ServerName <> "" Then LoadParam(g_ServerName, g_ShareName)
    End Sub

    Private Sub USBメモリ管理UToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles USBメモリ管理UToolStripMenuItem.Click
        Dim f As New Form1
        f.ShowDialog()
        ' 参照 may have left another location's settings in force.
        If g_ServerName <> "" Then LoadParam(g_ServerName, g_ShareName)
    End Sub

End Class

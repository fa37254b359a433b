' Checks whether an update is offered for the installed product and downloads it. On load, Init
' needs two executables beside the program and a registry version, and builds a version key from
' them. updatecheck starts worker BW1 in mode 0, which fetches an info file into a work folder.
' checkdownloadinfo then reads that file as an INI through GetPrivateProfileString to show
' messages and pick a file name and MD5. Button1 switches to mode 1 and reuses BW1 to save that
' file to the desktop, where checkdownloadfile verifies its hash. m_mode, m_file, m_MD5 and m_err
' pass between the UI thread and the worker, so each run must finish before the next starts.
Imports System.Runtime.InteropServices

Public Class Form1
    Private m_strAppPath As String
    Private m_strWorkPath As String

    Private m_MD5 As String
    Private m_file As String
    ''' <summary>
    ''' Chooses what BW1 downloads: 0 for the info file, 1 for the offered package; it is set before
    ''' RunWorkerAsync and read again in RunWorkerCompleted.
    ''' </summary>
    Private m_mode As Integer = 0
    Private m_dtStart As Date
    ''' <summary>
    ''' Message of the last download exception, written on the worker thread and shown by
    ''' checkdownloadfile.
    ''' </summary>
    Private m_err As String

    ''' <summary>
    ''' Built by Init as "&lt;last token of registry version&gt;-&lt;last token of file version&gt;"
    ''' and used as a section name in the info file.
    ''' </summary>
    Private m_myVer As String

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ''初期化
        Button1.Enabled = False
        Label1.Text = ""
        Label2.Text = ""

        ' On failure no check runs and Button1 stays disabled.
        If Init() = False Then
            Dim str As String = vbCrLf
            str += "　　チェック対象の製品ではありません。"
            TextBox1.Text = str
            Exit Sub
        End If

        Dim str1 As String = vbCrLf
        str1 += "　　確認しています。"
        TextBox1.Text = str1
        updatecheck()
    End Sub

    Private Sub Form1_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Closing is refused while the worker runs, so the completion handler never runs against a
        ' closed form.
        If BW1.IsBusy = True Then
            e.Cancel = True
        End If
    End Sub

    Private Sub Form1_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' Holding Shift clears the expected hash, so checkdownloadfile accepts the file without
        ' comparing MD5.
        If (Control.ModifierKeys And Keys.Shift) = Keys.Shift Then
            m_MD5 = ""
        End If

        downloadfile()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Private Function Init() As Boolean
        m_myVer = ""

        ''myの設定の取得
        m_strAppPath = My.Application.Info.DirectoryPath

        ' Without briroZa.exe next to this program, the product is treated as not installed.
        Dim strfile As String = String.Format("{0}\briroZa.exe", m_strAppPath)
        If System.IO.File.Exists(strfile) = False Then
            Return False
        End If

        ''ワークディレクトリ
        m_strWorkPath = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + "\ZalveBex\wbWorkSS"
        Try
            If System.IO.Directory.Exists(m_strWorkPath) = False Then
                System.IO.Directory.CreateDirectory(m_strWorkPath)
            End If
        Catch ex As Exception
        End Try

        Dim strVerS As String = ""
        ' A missing key leaves strVerS empty, and Init then fails.
        Dim regKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\STUD\wbWorkSS\Control", False)
        If IsNothing(regKey) = False Then
            strVerS = DirectCast(regKey.GetValue("Version", ""), String)
            regKey.Close()
        End If
        strVerS = strVerS.Trim()
        If strVerS = "" Then
            Return False
        End If

        strfile = String.Format("{0}\wbUSBsys.exe", m_strAppPath)
        If System.IO.File.Exists(strfile) = False Then
            Return False
        End If
        Dim strVerM As String = ""
        Try
            strVerM = System.Diagnostics.FileVersionInfo.GetVersionInfo(strfile).FileVersion
        Catch ex As Exception
            Return False
        End Try
        strVerM = Trim(strVerM)
        If strVerM = "" Then
            Return False
        End If

        Label1.Text = strVerS + "(" + strVerM + ")"

        Dim ver1() As String
        Dim ver2() As String
        Try
            ver1 = strVerS.Split(" "c)
            ver2 = strVerM.Split(" "c)
            m_myVer = ver1(ver1.Length - 1) + "-" + ver2(ver2.Length - 1)
        Catch ex As Exception
            m_myVer = ""
            Return False
        End Try

        Return True
    End Function

    Private Sub updatecheck()
        ' Both buttons stay disabled until RunWorkerCompleted re-enables Button2; Button1 returns
        ' only if checkdownloadinfo finds a file to offer.
        m_mode = 0
        Button1.Enabled = False
        Button2.Enabled = False
        m_dtStart = Now()
        m_err = ""
        BW1.RunWorkerAsync()
    End Sub

    Private Sub BW1_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BW1.DoWork
        ' Runs on the worker thread and reads m_mode and m_file, which the UI thread set before
        ' starting.
        Dim client As New System.Net.WebClient()
        Dim url As String
        Dim file As String
        If m_mode = 0 Then
            url = My.Settings.UpdateURL + "Info2.zip"
            file = m_strWorkPath + "\info2.dat"
        Else
            url = My.Settings.UpdateURL + m_file
            file = Environment.GetFolderPath(Environment.SpecialFolder.Desktop) + "\" + m_file
        End If

        ''既存のファイルを消す
        If System.IO.File.Exists(file) = True Then
            Try
                System.IO.File.Delete(file)
            Catch ex As Exception

            End Try
        End If

        '' ダウンロード
        Try
            ' NoCacheNoStore forces a fresh fetch on every check.
            client.CachePolicy = New System.Net.Cache.RequestCachePolicy(System.Net.Cache.RequestCacheLevel.NoCacheNoStore)
            client.DownloadFile(url, file)     ''不正な場合は例外を起こす
        Catch ex As Exception
            m_err = ex.Message
            ' A partial file is removed so the completion handlers treat the download as missing.
            If System.IO.File.Exists(file) = True Then
                Try
                    System.IO.File.Delete(file)
                Catch ex1 As Exception

                End Try
            End If
        End Try
    End Sub

    Private Sub BW1_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BW1.RunWorkerCompleted
        If m_mode = 0 Then
            checkdownloadinfo()
        Else
            checkdownloadfile()
        End If

        Button2.Enabled = True

        Dim dtEnd As Date = Now()
        ' DateDiff with "s" counts whole-second boundaries crossed between start and end.
        Dim second As Long = DateDiff("s", m_dtStart, dtEnd)
        Label2.Text = second.ToString() + " Sec"
    End Sub

    Private Sub checkdownloadinfo()
        Dim info_file As String = m_strWorkPath + "\info2.dat"

        Dim sz As String = ""
        If System.IO.File.Exists(info_file) = True Then

            Dim wcRet As New System.Text.StringBuilder(1024)
            Dim section As String
            Try
                ' The value of key "info" under section m_myVer is itself the name of the section
                ' read next. Results longer than the 1024-character buffer are truncated.
                GetPrivateProfileString(m_myVer, "info", "", wcRet, wcRet.Capacity, info_file)
                section = wcRet.ToString()
            Catch ex As Exception
                section = ""                ''安全側
            End Try

            Try
                If section <> "" Then
                    Dim msgCount As Integer

                    ' Msg0 holds the message count, and its default "0" yields no messages. A
                    ' non-numeric value throws and shows the status text. For example, Msg0=2
                    ' reads Msg1 and Msg2, each followed by a newline.
                    GetPrivateProfileString(section, "Msg0", "0", wcRet, wcRet.Capacity, info_file)
                    msgCount = Integer.Parse(wcRet.ToString())

                    For ix As Integer = 1 To msgCount
                        Dim key As String = String.Format("Msg{0}", ix)
                        GetPrivateProfileString(section, key, "", wcRet, wcRet.Capacity, info_file)
                        sz += wcRet.ToString() + vbNewLine
                    Next
                End If

                ' With no messages, file and MD5 are not read, and m_file keeps its earlier value.
                ' Initially that value is Nothing, which VB compares equal to "".
                If sz = "" Then
                    sz = "Ver " + m_myVer + " の情報はありません。"
                    GoTo OUT_LINE
                End If
                GetPrivateProfileString(section, "file", "", wcRet, wcRet.Capacity, info_file)
                m_file = wcRet.ToString()
                ' Only a bare file name is kept, so joining it to the desktop path stays in that
                ' folder.
                If IsPlainFileName(m_file) = False Then
                    m_file = ""
                End If
                GetPrivateProfileString(section, "MD5", "", wcRet, wcRet.Capacity, info_file)
                ' An empty MD5 makes checkdownloadfile skip verification.
                m_MD5 = wcRet.ToString()

            Catch ex As Exception
                sz = "ステータス" + vbNewLine
                sz += "　状態を確認できません。" + vbNewLine
                sz += "　時間を空けて確認してください。"
            End Try
        Else
            sz = "ステータス" + vbNewLine
            sz += "　状態を確認できません。" + vbNewLine
            sz += "　インターネット接続できる環境で確認してください。"
        End If
OUT_LINE:
        TextBox1.Text = sz

        ' Button1 is enabled only when a file name was accepted, since mode 1 builds its URL and
        ' target path from m_file.
        If m_file = "" Then
            Button1.Enabled = False
            TextBox2.Text = ""
        Else
            Button1.Enabled = True
            TextBox2.Text = m_file
        End If
    End Sub

    ''' <summary>
    ''' Rejects an empty name, invalid file-name characters, and names made only of dots and spaces
    ''' such as "..". It also rejects any name that GetFileName would shorten. "update.zip" passes.
    ''' </summary>
    Private Shared Function IsPlainFileName(name As String) As Boolean
        If String.IsNullOrEmpty(name) Then
            Return False
        End If
        If name.IndexOfAny(System.IO.Path.GetInvalidFileNameChars()) >= 0 Then
            Return False
        End If
        If name.Trim("."c, " "c).Length = 0 Then
            Return False
        End If
        Return String.Equals(System.IO.Path.GetFileName(name), name, StringComparison.Ordinal)
    End Function

    Private Sub downloadfile()
        m_mode = 1
        Button1.Enabled = False
        Button2.Enabled = False
        Label2.Text = ""

        Dim str As String = vbNewLine + "ダウンロードしています。" + vbNewLine
        str += "　終了するまでお待ちください。"
        TextBox1.Text = str

        m_dtStart = Now()
        m_err = ""
        BW1.RunWorkerAsync()
    End Sub

    Private Sub checkdownloadfile()
        ' This is the same path BW1_DoWork wrote to in mode 1.
        Dim filename As String = Environment.GetFolderPath(Environment.SpecialFolder.Desktop) + "\" + m_file
        Dim str As String
        If System.IO.File.Exists(filename) = True Then
            If m_MD5 <> "" Then
                Dim myMD5 As String = MakeMD5(filename)
                ' The comparison ignores case because MakeMD5 emits lowercase hex while the info
                ' file's value may differ in case. If MakeMD5 failed and returned "", a non-empty
                ' m_MD5 never matches.
                If String.Compare(m_MD5, myMD5, True) = 0 Then
                    TextBox2.Text = filename
                    str = vbNewLine + "ダウンロードが終わりました。"
                Else
                    str = vbNewLine + "ダウンロードを失敗しました。" + vbNewLine + " （ハッシュ値不整合）"
                    Try
                        System.IO.File.Delete(filename)
                    Catch ex As Exception

                    End Try
                End If
            Else
                str = vbNewLine + "ダウンロードが終わりました。"
                TextBox2.Text = filename
            End If
        Else
            ' A missing file means DownloadFile threw and the partial file was removed, so m_err
            ' holds the reason.
            str = vbNewLine + "ダウンロードを失敗しました。" + vbNewLine
            str += m_err
        End If
        TextBox1.Text = str
    End Sub

End Class

Module Module1

    ''' <summary>
    ''' Returns the MD5 as 32 lowercase hex characters, or "" when opening or hashing fails.
    ''' </summary>
    Public Function MakeMD5([file] As String) As String
        Try
            Dim fs As New System.IO.FileStream([file], System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.Read)
            '
            ' ハッシュ値を計算する
            '
            Dim md5 As New System.Security.Cryptography.MD5CryptoServiceProvider()
            Dim bs As Byte() = md5.ComputeHash(fs)
            md5.Clear()

            fs.Close()
            '
            ' byte型配列を16進数の文字列に変換
            '
            Dim result As New System.Text.StringBuilder()
            For Each b As Byte In bs
                ' "x2" writes each byte as two lowercase hex digits, zero-padded.
                result.Append(b.ToString("x2"))
            Next

            Return (result.ToString)
        Catch ex As Exception
            Return ("")
        End Try
    End Function

    ''' <summary>
    ''' Win32 INI reader copies the key's value, or lpDefault when the key or section is absent,
    ''' into the buffer, truncating it to nSize.
    ''' </summary>
    Public Declare Function GetPrivateProfileString Lib "KERNEL32.dll" Alias "GetPrivateProfileString" (ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As System.Text.StringBuilder, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
End Module

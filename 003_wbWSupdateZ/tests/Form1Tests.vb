Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

' The update checker's jobs, through Form1 as the program opens it, against the stand-in update
' server (python3 -m http.server on loopback) that each test starts and stops.
<Collection("UI")>
Public Class Form1Tests
    Implements IDisposable

    Private Const SECTION As String = "5.1-5.1.0.3"
    Private ReadOnly m_appPath As String = Global.wbWSupdateZ.My.MyProject.Application.Info.DirectoryPath
    ''' <summary>
    ''' A fresh temporary folder per test instance, so one test's notice and package files never
    ''' reach another; Dispose deletes it with everything in it.
    ''' </summary>
    Private ReadOnly m_serverDir As String = Path.Combine(Path.GetTempPath(), "wbupdate-" + Guid.NewGuid().ToString("N"))
    Private ReadOnly m_desktop As String = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
    Private m_server As Process

    ''' <summary>
    ''' xUnit builds a new instance for each test and disposes it afterwards, so this setup runs
    ''' before every test. It also puts back the registry Version value that the
    ''' installation-refusal theory deletes.
    ''' </summary>
    Public Sub New()
        ' The stand-in installation: briroZa.exe and wbUSBsys.exe beside the checker, and the
        ' version that the installer writes into the registry.
        File.WriteAllText(Path.Combine(m_appPath, "briroZa.exe"), "")
        Using key = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("Software\STUD\wbWorkSS\Control")
            key.SetValue("Version", "Ver 5.1")
        End Using
        ' The backslashes become the platform's separator, so the nested folders are also created
        ' when the tests run outside Windows.
        Directory.CreateDirectory(Path.Combine(m_serverDir, "download\wbws\update".Replace("\"c, Path.DirectorySeparatorChar)))
        Directory.CreateDirectory(m_desktop)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' m_server stays Nothing in tests that never call StartServer, so only a server that was
        ' started and is still running gets killed.
        If m_server IsNot Nothing AndAlso Not m_server.HasExited Then m_server.Kill()
        Directory.Delete(m_serverDir, True)
        File.Delete(Path.Combine(m_desktop, "pkg.zip"))
    End Sub

    Private Function UpdateDir() As String
        Return Path.Combine(m_serverDir, "download", "wbws", "update")
    End Function

    ' Serves m_serverDir and points the checker's setting at it.
    Private Sub StartServer()
        ' The server must answer before Form1 opens, because the worker starts its check as soon
        ' as the form is shown.
        Dim port As Integer = FreePort()
        m_server = Process.Start(New ProcessStartInfo("python3", String.Format("-m http.server --bind 127.0.0.1 {0} --directory {1}", port, m_serverDir)) With {.UseShellExecute = False, .RedirectStandardError = True})
        ' This retries a TCP connect every 100 ms until python accepts it. After 15 seconds the
        ' last SocketException is rethrown, which fails the test instead of leaving it waiting.
        Dim deadline As Date = Now.AddSeconds(15)
        Do
            Try
                Using c As New TcpClient("127.0.0.1", port)
                End Using
                Exit Do
            Catch ex As SocketException
                If Now > deadline Then Throw
                Thread.Sleep(100)
            End Try
        Loop
        SetUrl(port)
    End Sub

    Private Shared Sub SetUrl(port As Integer)
        ' The trailing slash is kept so that file names can follow it: files written to UpdateDir
        ' are served under this path.
        Global.wbWSupdateZ.My.MySettings.Default.Item("UpdateURL") = String.Format("http://127.0.0.1:{0}/download/wbws/update/", port)
    End Sub

    ''' <summary>
    ''' Binding to port 0 lets the OS pick a free port, which is released at once. The server can
    ''' then take it, or, in the unreachable-server test, nothing listens on it and connections are
    ''' refused.
    ''' </summary>
    Private Shared Function FreePort() As Integer
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim port As Integer = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Return port
    End Function

    Private Sub WriteNotice(section As String, file As String, md5 As String)
        ' An INI-style notice. The section header is followed by info, which names the [Pkg]
        ' section. That section holds Msg0=2 and two message lines, then the file name and its
        ' MD5, all joined by CRLF. The tests expect the two message lines in TextBox1, each
        ' followed by a newline.
        Dim lines As String = String.Format("[{0}]{1}info=Pkg{1}[Pkg]{1}Msg0=2{1}Msg1=一行目{1}Msg2=二行目{1}file={2}{1}MD5={3}{1}", section, vbCrLf, file, md5)
        System.IO.File.WriteAllText(Path.Combine(UpdateDir(), "Info2.zip"), lines)
        System.IO.File.WriteAllText(Path.Combine(UpdateDir(), "pkg.zip"), "package")
    End Sub

    ' Mono's WinForms sends every posted completion to the first thread that used WinForms, so all
    ' forms run on one UI thread with its own message loop, as in the program.
    Private Shared ReadOnly s_ui As Form = StartUiThread()

    ''' <summary>
    ''' A background STA thread runs the message loop for a hidden host form. Form1 is opened later
    ''' through this form's Invoke, and IsBackground lets the test process exit while the loop still
    ''' runs.
    ''' </summary>
    Private Shared Function StartUiThread() As Form
        Dim host As Form = Nothing
        Dim ready As New ManualResetEvent(False)
        Dim t As New Thread(Sub()
                                host = New Form()
                                ' Waiting for Load ensures the host's window handle exists before
                                ' Invoke is first called on it.
                                AddHandler host.Load, Sub() ready.Set()
                                host.ShowInTaskbar = False
                                host.WindowState = FormWindowState.Minimized
                                Application.Run(host)
                            End Sub)
        t.SetApartmentState(ApartmentState.STA)
        t.IsBackground = True
        t.Start()
        ready.WaitOne()
        Return host
    End Function

    ' Opens Form1 on the UI thread and runs the test body there.
    Private Shared Sub OnUiThread(body As Action(Of wbWSupdateZ.Form1))
        ' Invoke blocks the test thread until the body returns, and it rethrows a failed assertion
        ' there. Using disposes the form even when an assertion fails.
        s_ui.Invoke(New Action(Sub()
                                   Using f As New wbWSupdateZ.Form1()
                                       f.Show()
                                       body(f)
                                   End Using
                               End Sub))
    End Sub

    ''' <summary>
    ''' This pumps messages so the worker's completion runs on this thread, and returns once the
    ''' worker is idle and Button2 is enabled again. After 30 seconds it returns without failing and
    ''' leaves the verdict to the assertions that follow.
    ''' </summary>
    Private Shared Sub WaitIdle(f As wbWSupdateZ.Form1)
        Dim deadline As Date = Now.AddSeconds(30)
        Do
            Application.DoEvents()
            Thread.Sleep(20)
        Loop While (f.BW1.IsBusy OrElse Not f.Button2.Enabled) AndAlso Now < deadline
        Application.DoEvents()
    End Sub

    <Fact>
    Public Sub Start_ShowsVersionAndNotice_ThenDownloadsWithMatchingHash()
        StartServer()
        WriteNotice(SECTION, "pkg.zip", Global.wbWSupdateZ.Module1.MakeMD5(Path.Combine(UpdateDir(), "pkg.zip")))
        OnUiThread(Sub(f)
                       WaitIdle(f)
                       Assert.Equal("Ver 5.1(5.1.0.3)", f.Label1.Text)
                       Assert.Equal("一行目" + vbNewLine + "二行目" + vbNewLine, f.TextBox1.Text)
                       Assert.Equal("pkg.zip", f.TextBox2.Text)
                       Assert.True(f.Button1.Enabled)
                       Assert.Matches("^\d+ Sec$", f.Label2.Text)

                       ' The click starts the download, so the form must be waited on again before
                       ' the result can be read.
                       f.Button1.PerformClick()
                       WaitIdle(f)
                       Assert.Contains("ダウンロードが終わりました。", f.TextBox1.Text)
                       Assert.Equal("package", File.ReadAllText(Path.Combine(m_desktop, "pkg.zip")))
                   End Sub)
    End Sub

    <Fact>
    Public Sub Download_WithWrongHash_DeletesTheFile()
        StartServer()
        WriteNotice(SECTION, "pkg.zip", "00000000000000000000000000000000")
        OnUiThread(Sub(f)
                       WaitIdle(f)
                       f.Button1.PerformClick()
                       WaitIdle(f)
                       Assert.Contains("（ハッシュ値不整合）", f.TextBox1.Text)
                       Assert.False(File.Exists(Path.Combine(m_desktop, "pkg.zip")))
                   End Sub)
    End Sub

    ''' <summary>
    ''' The first row's notice has no section for the installed version, so Form1 reports that there
    ''' is no information. The second row names a file with a directory part: the messages still
    ''' show, but no download is offered.
    ''' </summary>
    <Theory>
    <InlineData("4.0-1.0.0.0", "pkg.zip", "Ver 5.1-5.1.0.3 の情報はありません。")>
    <InlineData(SECTION, "..\pkg.zip", "一行目")>
    Public Sub Check_WithoutSectionOrWithDirectoryInName_OffersNoDownload(section As String, file As String, expected As String)
        StartServer()
        WriteNotice(section, file, "")
        OnUiThread(Sub(f)
                       WaitIdle(f)
                       Assert.Contains(expected, f.TextBox1.Text)
                       Assert.False(f.Button1.Enabled)
                       Assert.Equal("", f.TextBox2.Text)
                   End Sub)
    End Sub

    <Fact>
    Public Sub Check_WithServerUnreachable_ShowsStatus()
        ' Nothing listens on this fresh port, so the connection is refused.
        SetUrl(FreePort())
        OnUiThread(Sub(f)
                       WaitIdle(f)
                       Assert.Contains("インターネット接続できる環境で確認してください。", f.TextBox1.Text)
                       Assert.False(f.Button1.Enabled)
                   End Sub)
    End Sub

    <Theory>
    <InlineData("briroZa.exe")>
    <InlineData("wbUSBsys.exe")>
    <InlineData("Version")>
    Public Sub Start_WithoutPartOfTheInstallation_IsRefused(missing As String)
        ' The file is moved rather than deleted so that Finally can put it back. A deleted
        ' registry value is restored by the next test's constructor.
        Dim moved As String = Path.Combine(m_appPath, missing + ".away")
        If missing = "Version" Then
            Using key = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("Software\STUD\wbWorkSS\Control")
                key.DeleteValue("Version")
            End Using
        Else
            File.Move(Path.Combine(m_appPath, missing), moved)
        End If
        Try
            OnUiThread(Sub(f)
                           ' There is no WaitIdle here: the refusal is already in place once Show
                           ' returns, and the worker never starts.
                           Assert.Contains("チェック対象の製品ではありません。", f.TextBox1.Text)
                           Assert.False(f.BW1.IsBusy)
                           Assert.Equal("", f.Label1.Text)
                       End Sub)
        Finally
            If File.Exists(moved) Then File.Move(moved, Path.Combine(m_appPath, missing))
        End Try
    End Sub

    <Fact>
    Public Sub Close_IsRefusedWhileTheWorkerRuns()
        ' A server that accepts the connection and answers nothing keeps the worker busy.
        Dim silent As New TcpListener(IPAddress.Loopback, 0)
        ' The listener never calls Accept, but the OS still completes the handshake into its
        ' backlog. The worker's request therefore connects and then waits for an answer that never
        ' comes.
        silent.Start()
        SetUrl(CType(silent.LocalEndpoint, IPEndPoint).Port)
        OnUiThread(Sub(f)
                       Assert.True(f.BW1.IsBusy)
                       f.Close()
                       Application.DoEvents()
                       Assert.True(f.Visible)
                       ' Stopping the listener drops the pending connection, so the worker's
                       ' request fails and the worker finishes. After that, Close is allowed.
                       silent.Stop()
                       WaitIdle(f)
                       f.Close()
                       Assert.False(f.Visible)
                   End Sub)
    End Sub
End Class

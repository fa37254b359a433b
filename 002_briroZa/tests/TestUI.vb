<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The console's globals and folders for the tests: an installation under a temporary folder, and
''' a file server \\tmp\share that MONO_IOMAP maps to /tmp/share. Answers dialogs from a timer.
''' Each test starts with NewShare, or Init when it needs no share, so that it sees no other's state.
''' </summary>
Friend Module TestUI
    Public Root As String
    Public Share As String
    Public Usb As String
    Private m_Made As New List(Of String)

    ''' <summary>The console's registry key under HKLM.</summary>
    Public Const KEY As String = "Software\STUD\wbWorkSS"

    ''' <summary>
    ''' Makes the installation anew and reads the console's globals from it, as the program starts.
    ''' The functions are the installer's: HKLM Control\Attest and \Memory, and [Debug] briroZaExtend
    ''' in the installation's Setting.ini.
    ''' </summary>
    Public Sub Init(Optional bAttest As Boolean = False, Optional bMemory As Boolean = False, Optional bExtend As Boolean = False)
        If Root Is Nothing Then
            Root = Path.Combine(Path.GetTempPath(), "brz" & Process.GetCurrentProcess().Id)
            m_Made.Add(Root)
            ' Folders are removed at the end of the run only: a test's globals never point at a removed one.
            AddHandler AppDomain.CurrentDomain.DomainUnload,
                Sub()
                    For Each d As String In m_Made
                        For Each s As String In Directory.GetDirectories(Path.GetDirectoryName(d), Path.GetFileName(d) & "*")
                            Directory.Delete(s, True)
                        Next
                    Next
                End Sub
            ' stubs/notepad stands in for notepad.exe, which 管理者権限 starts as the given user.
            Dim np As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../stubs/notepad"))
            Environment.SetEnvironmentVariable("PATH", np & ":" & Environment.GetEnvironmentVariable("PATH"))
        End If
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("ja-JP", False)
        If Directory.Exists(Root) Then Directory.Delete(Root, True)
        g_AppPath = Root & "\WinBird\Bin"
        g_DataPath = Root & "\WinBird\Data\wbWorkSS"
        g_EnvPath = Root & "\WinBird\Env\wbWorkSS"
        Directory.CreateDirectory(g_EnvPath)
        If bExtend Then WritePrivateProfileString("Debug", "briroZaExtend", "1", g_EnvPath & "\Setting.ini")
        Using k As RegistryKey = Registry.LocalMachine.CreateSubKey(KEY & "\Control")
            If bAttest Then k.SetValue("Attest", "1") Else k.DeleteValue("Attest", False)
            If bMemory Then k.SetValue("Memory", "1") Else k.DeleteValue("Memory", False)
        End Using
        ' The plugged-in memories of the WMI stand-in: none until a test makes one.
        Usb = Path.Combine(Root, "usb")
        Directory.CreateDirectory(Usb)
        Environment.SetEnvironmentVariable("WB_USB_ROOT", Usb)
        g_APPName = "Console"
        InitParam()
    End Sub

    ''' <summary>
    ''' Makes a new empty share with an Env folder and points the console at it, after a new
    ''' installation unless bInit is False (one made by Init, or a further share in the same test).
    ''' </summary>
    Public Function NewShare(Optional bInit As Boolean = True) As String
        If bInit Then Init()
        Share = "brz" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Directory.CreateDirectory("/tmp/" & Share & "/Env")
        m_Made.Add("/tmp/" & Share)
        g_ServerName = "tmp"
        g_ShareName = Share
        Return "/tmp/" & Share & "/Env/"
    End Function

    ''' <summary>A file in the Env folder of the test's share, or of another share.</summary>
    Public Function EnvFile(ByVal name As String, Optional ByVal share As String = Nothing) As String
        Return Path.Combine("/tmp", If(share, TestUI.Share), "Env", name)
    End Function

    ''' <summary>A reference location on the server tmp, as 環境設定 keeps it in LocationData.</summary>
    Public Sub AddLocation(strName As String, strShare As String, Optional bSelect As Boolean = False)
        NewCommand(g_cnRef, "INSERT INTO LocationData([Name],[Server],[Share],[Select],[Num]) VALUES (?,?,?,?,0)", strName, "tmp", strShare, bSelect).Execute()
    End Sub

    Public Sub Password(ParamArray pass() As String)
        For Each p As String In pass
            Answer(Of Form0)(Sub(f)
                                 f.TextBox1.Text = p
                                 f.ButtonOK.PerformClick()
                             End Sub)
        Next
    End Sub

    ''' <summary>Starts the console as the program does: Form5, which asks the password in Form0.</summary>
    Public Function Start(ParamArray pass() As String) As Form5
        Password(pass)
        Return Open()
    End Function

    Public Function Open() As Form5
        Dim f As New Form5
        f.Show()
        Application.DoEvents()
        Return f
    End Function

    ''' <summary>Starts the console with its password set to pass.</summary>
    Public Function StartWith(pass As String) As Form5
        Using k As RegistryKey = Registry.LocalMachine.CreateSubKey(KEY)
            k.SetValue("ProductKey", LCase(makeMD5(pass)))
        End Using
        Return Start(pass)
    End Function

    ''' <summary>First column of a query on a file, or on the local copy of Info5.dat the form has open.</summary>
    Public Function Query(ByVal file As String, ByVal sql As String, ByVal ParamArray values() As Object) As List(Of String)
        Dim cn As ADODB.Connection = Nothing
        Assert.True(ConnectSelectDB(cn, If(file, Path.Combine(g_DataPath, "Data", INFO_DB))))
        Dim rs As ADODB.Recordset = NewCommand(cn, sql, values).Execute()
        Dim l As New List(Of String)
        Do Until rs.EOF
            l.Add(Convert.ToString(rs.Fields(0).Value))
            rs.MoveNext()
        Loop
        rs.Close()
        cn.Close()
        Return l
    End Function

    Public Function Ini(strFile As String, strSection As String, strKey As String) As String
        Dim sb As New Text.StringBuilder(1024)
        GetPrivateProfileString(strSection, strKey, "", sb, sb.Capacity, strFile)
        Return sb.ToString
    End Function

    '--- dialogs answered from a timer, in order, each on the first visible open form that fits
    Private m_Steps As New List(Of KeyValuePair(Of Func(Of Form, Boolean), Action(Of Form)))
    Private m_Errors As New List(Of Exception)
    Private WithEvents m_Timer As Timer
    Private m_dtLast As DateTime
    Public Messages As New List(Of String)

    Public Sub Answer(Of T As Form)(act As Action(Of T))
        Answer(Function(f) f.GetType() Is GetType(T), Sub(f) act(CType(f, T)))
    End Sub

    ''' <summary>Answers the next file dialog (Mono's own form) with a path.</summary>
    Public Sub AnswerFile(strFile As String)
        Answer(Function(f) f.GetType().Assembly Is GetType(Form).Assembly,
               Sub(d)
                   Find(Of ComboBox)(d).Last(Function(c) c.GetType() Is GetType(ComboBox)).Text = strFile
                   Find(Of Button)(d).First(Function(b) b.Text = "Save" Or b.Text = "Open").PerformClick()
               End Sub)
    End Sub

    Private Sub Answer(fits As Func(Of Form, Boolean), act As Action(Of Form))
        m_Steps.Add(New KeyValuePair(Of Func(Of Form, Boolean), Action(Of Form))(fits, act))
        If m_Timer Is Nothing Then
            m_Timer = New Timer With {.Interval = 50}
            Messages.Clear()
        End If
        m_dtLast = Now
        m_Timer.Start()
    End Sub

    ''' <summary>Clicks OK on a FormMsg and keeps its text.</summary>
    Public Sub Ok(f As FormMsg)
        Messages.Add(f.Label1.Text)
        f.Button1.PerformClick()
    End Sub

    Public Function Find(Of T As Control)(c As Control) As List(Of T)
        Dim l As New List(Of T)
        For Each x As Control In c.Controls
            If TypeOf x Is T Then l.Add(CType(x, T))
            l.AddRange(Find(Of T)(x))
        Next
        Return l
    End Function

    ''' <summary>Stops the timer; fails when an answer failed or a queued answer found no dialog.</summary>
    Public Sub Done()
        Dim n As Integer = m_Steps.Count
        Dim errs() As Exception = m_Errors.ToArray()
        m_Steps.Clear()
        m_Errors.Clear()
        If m_Timer IsNot Nothing Then m_Timer.Dispose()
        m_Timer = Nothing
        Assert.Empty(errs)
        Assert.Equal(0, n)
    End Sub

    Private Sub m_Timer_Tick(sender As Object, e As EventArgs) Handles m_Timer.Tick
        If m_Steps.Count = 0 Then Return
        Dim s = m_Steps(0)
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
            If f.Visible AndAlso s.Key.Invoke(f) Then
                m_Steps.RemoveAt(0)
                m_dtLast = Now
                ' Run after the tick, so that a dialog it opens is answered by later ticks. A failed
                ' answer closes its dialog and fails the test in Done.
                f.BeginInvoke(New MethodInvoker(Sub()
                                                    Try
                                                        s.Value.Invoke(f)
                                                    Catch ex As Exception
                                                        m_Errors.Add(ex)
                                                        f.Close()
                                                    End Try
                                                End Sub))
                Return
            End If
        Next
        ' No dialog came: close the modal ones so that the test ends and fails.
        If (Now - m_dtLast).TotalSeconds > 15 Then
            For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
                If f.Modal Then f.DialogResult = DialogResult.Cancel
            Next
        End If
    End Sub
End Module

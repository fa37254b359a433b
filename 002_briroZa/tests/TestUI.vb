<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The console's globals and folders for the tests: an installation under a temporary folder, and
''' a file server \\tmp\share that MONO_IOMAP maps to /tmp/share. Answers dialogs from a timer.
''' </summary>
Friend Module TestUI
    Public Root As String
    Public Share As String
    Private m_bInit As Boolean = False

    Public Sub Init()
        If m_bInit Then Return
        m_bInit = True
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("ja-JP", False)
        Root = Path.Combine(Path.GetTempPath(), "brz" & Process.GetCurrentProcess().Id)
        g_AppPath = Root & "\WinBird\Bin"
        g_DataPath = Root & "\WinBird\Data\wbWorkSS"
        g_EnvPath = Root & "\WinBird\Env\wbWorkSS"
        Directory.CreateDirectory(g_EnvPath)
        g_APPName = "Console"
        InitParam()
        ' stubs/notepad stands in for notepad.exe, which 管理者権限 starts as the given user.
        Dim np As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../stubs/notepad"))
        Environment.SetEnvironmentVariable("PATH", np & ":" & Environment.GetEnvironmentVariable("PATH"))
    End Sub

    ''' <summary>Makes a new empty share with an Env folder and points the console at it.</summary>
    Public Function NewShare() As String
        Init()
        Share = "brz" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Directory.CreateDirectory("/tmp/" & Share & "/Env")
        g_ServerName = "tmp"
        g_ShareName = Share
        Return "/tmp/" & Share & "/Env/"
    End Function

    Public Function Ini(strFile As String, strSection As String, strKey As String) As String
        Dim sb As New Text.StringBuilder(1024)
        GetPrivateProfileString(strSection, strKey, "", sb, sb.Capacity, strFile)
        Return sb.ToString
    End Function

    '--- dialogs answered from a timer, in order, each on the first visible open form of its type
    Private m_Steps As New List(Of KeyValuePair(Of Type, Action(Of Form)))
    Private WithEvents m_Timer As Timer
    Private m_dtLast As DateTime
    Public Messages As New List(Of String)

    Public Sub Answer(Of T As Form)(act As Action(Of T))
        m_Steps.Add(New KeyValuePair(Of Type, Action(Of Form))(GetType(T), Sub(f) act(CType(f, T))))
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

    ''' <summary>Stops the timer; fails when a queued answer found no dialog.</summary>
    Public Sub Done()
        Dim n As Integer = m_Steps.Count
        m_Steps.Clear()
        If m_Timer IsNot Nothing Then m_Timer.Dispose()
        m_Timer = Nothing
        Assert.Equal(0, n)
    End Sub

    Private Sub m_Timer_Tick(sender As Object, e As EventArgs) Handles m_Timer.Tick
        If m_Steps.Count = 0 Then Return
        Dim s = m_Steps(0)
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
            If f.GetType() Is s.Key AndAlso f.Visible Then
                m_Steps.RemoveAt(0)
                m_dtLast = Now
                ' Run after the tick, so that a dialog it opens is answered by later ticks.
                f.BeginInvoke(s.Value, f)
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

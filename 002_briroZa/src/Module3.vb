Imports System.IO
Imports System.Text
Imports System.Globalization

''' <summary>
''' 使用記録の収集. The client writes one log per session and uploads it at exit as
''' \\server\share\Log\{host}\V{yyyyMMddHHmm}.dat, followed by an empty .inf of the same name once the
''' copy is complete. CollectLog reads each complete log of the own server and of every checked
''' reference location into USBLog.mdb, and records it in LogFile so that it is read only once.
''' </summary>
Module Module3

    '// LogData.DataType: the kinds of Form6's operation boxes ChkOp1 to ChkOp4 (0 USB認証, which
    '// the client's log does not hold)
    Public Const LOG_USB As Integer = 1         '// USBメモリ使用 (B1, B2)
    Public Const LOG_FILE As Integer = 2        '// ファイル操作 (C)
    Public Const LOG_SYSTEM As Integer = 3      '// システム通知 (D)

    '// 収集先: 自グループと、参照先のうち検索対象 (Select) にチェックのあるもの
    Public Function LogLocations() As List(Of _Location)
        Dim locations As New List(Of _Location)
        Dim loc As _Location
        loc.m_strLocation = MY_GROUP
        loc.m_strServerName = g_ServerName
        loc.m_strShareName = g_ShareName
        locations.Add(loc)

        If Not IsNothing(g_cnRef) Then
            Dim rs As New ADODB.Recordset
            Try
                rs.Open("SELECT [Name],[Server],[Share],[Select] From LocationData Order By [Num]", g_cnRef, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockUnspecified)
                Do Until rs.EOF
                    ' As in Form3, a NULL Select reads as unchecked.
                    If Not IsDBNull(rs.Fields(3).Value) AndAlso CBool(rs.Fields(3).Value) Then
                        loc.m_strLocation = rs.Fields(0).Value
                        loc.m_strServerName = rs.Fields(1).Value
                        loc.m_strShareName = IIf(IsDBNull(rs.Fields(2).Value), "", rs.Fields(2).Value)
                        If loc.m_strShareName = "" Then loc.m_strShareName = DEFAULT_SHARNAME
                        locations.Add(loc)
                    End If
                    rs.MoveNext()
                Loop
                rs.Close()
            Catch ex As Exception
                g_Log.Print(LL_ERR, " *LogLocations() LocationData {0}", ex.Message)
            End Try
        End If
        Return locations
    End Function

    '=== 使用記録の収集 ===================================================================================
    Public Sub CollectLog()

        Dim cn As New ADODB.Connection
        Try
            cn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & g_LogDBFile & ";"
            cn.Open()
        Catch ex As Exception
            g_Log.Print(LL_ERR, " *CollectLog({0}) {1}", g_LogDBFile, ex.Message)
            Exit Sub
        End Try

        For Each loc As _Location In LogLocations()
            Dim strLogDir As String = String.Format("\\{0}\{1}\Log", loc.m_strServerName, loc.m_strShareName)
            If loc.m_strServerName = "" OrElse Not Directory.Exists(strLogDir) Then Continue For
            For Each strHostDir As String In Directory.GetDirectories(strLogDir)
                Dim strHost As String = Path.GetFileName(strHostDir)
                For Each strFile As String In Directory.GetFiles(strHostDir, "V*.dat")
                    ' A log without its .inf is still being copied; it is read on a later collection.
                    If Not File.Exists(Path.ChangeExtension(strFile, ".inf")) Then Continue For
                    Try
                        CollectLogFile(cn, loc.m_strLocation, strHost, strFile)
                    Catch ex As Exception
                        g_Log.Print(LL_ERR, " *CollectLog({0}) {1}", strFile, ex.Message)
                    End Try
                Next
            Next
        Next
        cn.Close()

        Call DeleteLog()

    End Sub

    ''' <summary>
    ''' Reads one log into LogData unless LogFile already holds it. The C, D and B2 lines take the
    ''' computer, user and USB ID of the B1 line before them; before any B1 the computer is the
    ''' log's folder name. A line that cannot be read is logged and skipped.
    ''' </summary>
    Private Sub CollectLogFile(ByVal cn As ADODB.Connection, ByVal strLocation As String, ByVal strHost As String, ByVal strFile As String)

        Dim strName As String = Path.GetFileName(strFile)
        Dim cmd As ADODB.Command = NewCommand(cn, "SELECT [FileName] FROM LogFile WHERE [Location]=? AND [HostName]=? AND [FileName]=?", strLocation, strHost, strName)
        Dim rs As ADODB.Recordset = cmd.Execute()
        Dim bDone As Boolean = Not rs.EOF
        rs.Close()
        If bDone Then Exit Sub

        Dim strPC As String = strHost
        Dim strUser As Object = DBNull.Value
        Dim strUSB As Object = DBNull.Value
        Dim iData As Integer = 0
        For Each strLine As String In File.ReadAllLines(strFile, Encoding.GetEncoding("shift_jis"))
            If strLine.Trim = "" Then Continue For
            Try
                Dim s() As String = strLine.Split(vbTab)
                Dim dt As Date = Date.ParseExact(s(0), "yyyy/MM/dd HH:mm:ss", CultureInfo.InvariantCulture)
                Dim iType As Integer
                Dim iOperation As Object = DBNull.Value
                Dim strData As Object = DBNull.Value
                Select Case s(1)
                    Case "B1"       '// 時刻 B1 ホスト ユーザー USBキーID USB使用者
                        strPC = s(2)
                        strUser = s(3)
                        strUSB = s(4)
                        iType = LOG_USB
                        iOperation = 1      '// 使用開始
                    Case "B2"
                        iType = LOG_USB
                        iOperation = 3      '// 使用終了
                    Case "C"        '// 時刻 C モード パス
                        iType = LOG_FILE
                        iOperation = ModeToOperation(Integer.Parse(s(2)))
                        strData = s(3)
                    Case "D"        '// 時刻 D メッセージ
                        iType = LOG_SYSTEM
                        strData = s(2)
                    Case Else
                        Throw New FormatException("unknown type")
                End Select
                NewCommand(cn, "INSERT INTO LogData([Location],[DateTime],[DataType],[PCName],[UserName],[USBID],[Operation],[FileName]) VALUES (?,?,?,?,?,?,?,?)",
                           strLocation, dt, iType, strPC, strUser, strUSB, iOperation, strData).Execute()
                iData = iData + 1
            Catch ex As Exception
                g_Log.Print(LL_ERR, " *CollectLogFile({0}) [{1}] {2}", strFile, strLine, ex.Message)
            End Try
        Next

        NewCommand(cn, "INSERT INTO LogFile([Location],[HostName],[FileName],[DateTime]) VALUES (?,?,?,?)",
                   strLocation, strHost, strName, Now).Execute()
        g_Log.Print(LL_INFO, "  CollectLogFile({0}) {1} 件", strFile, iData)

    End Sub

    ''' <summary>
    ''' The client's file event modes as LogData.Operation (1 作成, 2 確認, 3 削除):
    '''   1 created      -> 1 作成
    '''   2 deleted      -> 3 削除
    '''   3 changed      -> 2 確認
    '''   4 renamed from -> 3 削除 (the old name is gone)
    '''   5 renamed to   -> 1 作成 (the new name appears)
    '''   0 any other change the watcher reports -> 2 確認
    ''' </summary>
    Private Function ModeToOperation(ByVal iMode As Integer) As Integer
        Select Case iMode
            Case 1, 5
                Return 1
            Case 0, 3
                Return 2
            Case 2, 4
                Return 3
            Case Else
                Throw New FormatException("unknown mode")
        End Select
    End Function

    ''' <summary>
    ''' Keeps the last g_iHold days, today included, as Form6's default period does. Runs at most
    ''' once a day: the day is kept under [LogData] Delete in the data path's Setting.ini, which
    ''' Form3 clears when the retention changes.
    ''' </summary>
    Private Sub DeleteLog()

        ' 0 means the share's DataHold was never read (no server reached); Form3 allows 1 to 400.
        If g_iHold < 1 Then Exit Sub
        Dim strFile As String = String.Format("{0}\Setting.ini", g_DataPath)
        Dim sb As New StringBuilder(1024)
        Dim strToday As String = Now.ToString("yyyy/MM/dd")
        GetPrivateProfileString("LogData", "Delete", "", sb, sb.Capacity, strFile)
        If sb.ToString = strToday Then Exit Sub

        Dim cn As New ADODB.Connection
        Try
            cn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & g_LogDBFile & ";"
            cn.Open()
            NewCommand(cn, "DELETE FROM LogData WHERE [DateTime] < ?", Today.AddDays(1 - g_iHold)).Execute()
            cn.Close()
        Catch ex As Exception
            g_Log.Print(LL_ERR, " *DeleteLog() {0}", ex.Message)
            Exit Sub
        End Try
        DBCompact2(g_LogDBFile)
        WritePrivateProfileString("LogData", "Delete", strToday, strFile)

    End Sub

End Module

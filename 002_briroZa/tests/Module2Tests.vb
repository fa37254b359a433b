''' <summary>The rules in Module2 that the jobs rest on.</summary>
Public Class Module2Tests

    <Fact>
    Public Sub CheckExecControler_LockRules()
        Dim env As String = NewShare()
        ' Another computer's lock (names compared without case) is reported and never released here.
        File.WriteAllText(env & "info.lok", "OTHER" & vbCrLf)
        ' Type 1 reads info.lok: the holder's name is returned when the flag is True, and "**"
        ' when it is False.
        Assert.Equal("OTHER", CheckExecControler("tmp", Share, True, 1, False))
        Assert.Equal("**", CheckExecControler("tmp", Share, False, 1, False))
        Assert.True(File.Exists(env & "info.lok"))
        ' Type 2 reads ref.lok, where this computer's name in upper case counts as its own lock
        ' and gives "".
        File.WriteAllText(env & "ref.lok", UCase(Environment.MachineName) & vbCrLf)
        Assert.Equal("", CheckExecControler("tmp", Share, True, 2, False))
        ' Unknown type, no server, an unreachable share.
        Assert.Equal("", CheckExecControler("tmp", Share, True, 3, False))
        Assert.Equal("", CheckExecControler("", Share, True, 0, False))
        Assert.Equal("**", CheckExecControler("tmp", Share & "x", True, 0, False))
    End Sub

    ''' <summary>
    ''' Makes the info DB, inserts USBData rows in the nine listed columns, and returns the open
    ''' connection for the caller to close.
    ''' </summary>
    Private Shared Function NewInfoDB(strFile As String, ParamArray rows()() As Object) As ADODB.Connection
        Assert.True(MakeInfoDB(strFile))
        Dim cn As ADODB.Connection = Nothing
        Assert.True(ConnectSelectDB(cn, strFile))
        For Each r As Object() In rows
            NewCommand(cn, "INSERT INTO USBData([ID],[User],[Halt],[Func],[Invalid],[UseDateS],[UseDateE],[LogonUser],[LogonDom]) VALUES (?,?,?,?,?,?,?,?,?)", r).Execute()
        Next
        Return cn
    End Function

    <Fact>
    Public Sub TransServerData_LoadAndSave()
        Dim env As String = NewShare()
        Dim strLocal As String = g_DataPath & "\Data\" & INFO_DB
        Dim strErr As String = ""
        ' Load copies the server's file; with none there, the local copy goes.
        NewInfoDB(env & INFO_DB, {"K1", "u", False, 1, Nothing, Nothing, Nothing, "", ""}).Close()
        ' Success returns the local Data folder path.
        Assert.Equal(g_DataPath & "\Data", TransServerData("tmp", Share, True, strErr))
        Assert.True(File.Exists(strLocal))
        File.Delete(env & INFO_DB)
        ' With no file on the server, loading deletes the local copy.
        Assert.Equal(g_DataPath & "\Data", TransServerData("tmp", Share, True, strErr))
        Assert.False(File.Exists(strLocal))

        ' Save compacts the local copy and moves it, Setting.lst and Setting.dat to the share.
        NewInfoDB(strLocal, {"K2", "u", False, 1, Nothing, Nothing, Nothing, "", ""}).Close()
        File.WriteAllText(g_DataPath & "\Data\Setting.lst", "lst")
        File.WriteAllText(g_DataPath & "\Data\Setting.dat", "dat")
        ' False is the save direction, which leaves strErr empty.
        Assert.Equal(g_DataPath & "\Data", TransServerData("tmp", Share, False, strErr))
        Assert.Equal("", strErr)
        Assert.False(File.Exists(strLocal))
        Assert.Equal("lst", File.ReadAllText(env & "Setting.lst"))
        Assert.Equal("dat", File.ReadAllText(env & "Setting.dat"))
        Assert.Equal({"K2"}, Query(env & INFO_DB, "SELECT [ID] FROM USBData"))

        ' Another computer holding info.lok stops it; so does an unreachable share.
        File.WriteAllText(env & "info.lok", "OTHER" & vbCrLf)
        ' Failure returns "" and puts the reason in strErr.
        Assert.Equal("", TransServerData("tmp", Share, True, strErr))
        Assert.StartsWith("管理機能は OTHER で使用中です。", strErr)
        Assert.Equal("", TransServerData("tmp", Share & "x", True, strErr))
        Assert.Equal("サーバー (tmp) に接続できません。", strErr)
    End Sub

    <Fact>
    Public Sub LoadParam_LimitsAndLists()
        Dim env As String = NewShare()
        File.WriteAllText(env & "Setting.ini", String.Join(vbLf, {"[System]", "USB=2000", "UserPC=21", "SystemFileSize=70000",
            "[Info]", "USBStart=x", "USBEnd=2025/03/31",
            "[Disallow]", "Disallow000=a", "Disallow001=b", "Disallow003=d", "[Restrict]", "Restrict000=r"}))
        LoadParam("tmp", Share)
        ' USB=2000 becomes 1000, UserPC=21 reads as 99, and SystemFileSize 70000 becomes 65535.
        Assert.Equal(1000, g_iMAX_USB)
        Assert.Equal(99, g_iMAX_PC)
        Assert.Equal(65535UI, g_iFileSize)
        ' The unreadable USBStart gives USE_DATA_S, and a bare USBEnd date gets 23:59:00.
        Assert.Equal(USE_DATA_S, g_strUSBStart)
        Assert.Equal("2025/03/31 23:59:00", g_strUSBEnd)
        ' Disallow000 and Disallow001 are read, but Disallow003 after the gap is not; the lists'
        ' first entry is skipped here.
        Assert.Equal({"a", "b"}, g_DisallowList.Skip(1))
        Assert.Equal({"r"}, g_RestrictList.Skip(1))

        ' Missing keys give 100, 8192 and USE_DATA_E, and the Disallow list keeps only its first
        ' entry.
        File.WriteAllText(env & "Setting.ini", "[System]" & vbLf & "UserPC=20" & vbLf)
        LoadParam("tmp", Share)
        Assert.Equal(100, g_iMAX_USB)
        Assert.Equal(20, g_iMAX_PC)
        Assert.Equal(8192UI, g_iFileSize)
        Assert.Equal(USE_DATA_E, g_strUSBEnd)
        Assert.Single(g_DisallowList)
    End Sub

    ''' <summary>
    ''' Returns the first three columns of each row, comma-joined.
    ''' </summary>
    Private Shared Function Keys(strFile As String, strSql As String) As String()
        Dim cn As ADODB.Connection = Nothing
        Assert.True(ConnectSelectDB(cn, strFile))
        Dim rs As ADODB.Recordset = NewCommand(cn, strSql).Execute()
        Dim l As New List(Of String)
        Do Until rs.EOF
            l.Add(String.Join(",", Enumerable.Range(0, 3).Select(Function(i) Convert.ToString(rs.Fields(i).Value))))
            rs.MoveNext()
        Loop
        rs.Close()
        cn.Close()
        Return l.ToArray()
    End Function

    <Fact>
    Public Sub MakeNewSettingData_ChoosesRowsByFuncHaltAndInvalid()
        NewShare()
        LoadParam("tmp", Share)
        Dim dir As String = Root & "\set" & Guid.NewGuid().ToString("N").Substring(0, 6)
        Directory.CreateDirectory(dir)
        Dim cn As ADODB.Connection = NewInfoDB(dir & "\Info.dat",
            {"M", "u", False, 1, Nothing, #2024/01/02#, #2024/12/31#, "", ""},
            {"A", "u", False, 2, Nothing, Nothing, Nothing, "lu", "ld"},
            {"B", "u", False, 3, Nothing, Nothing, #2024/12/31#, "lb", ""},
            {"N", "", False, 3, Nothing, Nothing, Nothing, "", ""},
            {"H", "u", True, 3, Nothing, Nothing, Nothing, "", ""},
            {"I", "u", False, 3, #2024/01/01#, Nothing, Nothing, "", ""})
        Assert.True(MakeNewSettingDataMemory(cn, dir & "\Setting.lst"))
        Assert.True(MakeNewSettingDataAttest(cn, dir & "\Setting2.lst"))
        cn.Close()
        Dim s As String = CDate(USE_DATA_S).ToString(), e As String = CDate(USE_DATA_E).ToString()
        ' Either date missing gives both global dates.
        Assert.Equal({"00000000,False,", "B,True," & s, "M,True," & CDate("2024/01/02").ToString()},
                     Keys(dir & "\Setting.lst", "SELECT [Key],[Let],[UseDateS] FROM USBList ORDER BY [Key]"))
        ' Funcs 2 and 3 go to the authentication list with their logon user and domain.
        Assert.Equal({"00000000,xxx,", "A,lu,ld", "B,lb,"},
                     Keys(dir & "\Setting2.lst", "SELECT [Key],[ID],[Dom] FROM UserList ORDER BY [Key]"))
        ' B's end date is replaced by the global end, because its start was missing.
        Assert.Equal({e}, Query(dir & "\Setting2.lst", "SELECT [UseDateE] FROM UserList WHERE [Key]=?", "B"))
        ' Setting.dat is written beside the list with six comma-separated fields.
        Assert.Equal(6, File.ReadAllText(dir & "\Setting.dat").Trim().Split(","c).Length)
    End Sub

    <Fact>
    Public Sub LoadUserName_ReadsReversedUtf16Layout()
        Init()
        Dim b(131) As Byte
        ' "ab": char 0 at bytes 119/118, char 2 at bytes 115/114 (reversed), length at byte 120.
        b(119) = AscW("a"c) : b(115) = AscW("b"c) : b(120) = 2
        Dim strFile As String = Root & "\Info.dat"
        File.WriteAllBytes(strFile, b)
        Assert.Equal("ab", LoadUserName(strFile))
        ' A missing file gives "".
        Assert.Equal("", LoadUserName(strFile & "x"))
    End Sub

    <Fact>
    Public Sub SplitLogonData_And_MakeLogonUser()
        Dim u As String = Nothing, d As String = Nothing
        SplitLogonData("user@dom", u, d) : Assert.Equal({"user", "dom"}, {u, d})
        SplitLogonData("user", u, d) : Assert.Equal({"user", ""}, {u, d})
        ' More than one @ gives both parts empty.
        SplitLogonData("a@b@c", u, d) : Assert.Equal({"", ""}, {u, d})
        SplitLogonData("", u, d) : Assert.Equal({"", ""}, {u, d})
        Assert.Equal("user@dom", MakeLogonUser("user", "dom"))
        Assert.Equal("user", MakeLogonUser("user", ""))
        ' An empty user gives "" even with a domain.
        Assert.Equal("", MakeLogonUser("", "dom"))
    End Sub
End Class

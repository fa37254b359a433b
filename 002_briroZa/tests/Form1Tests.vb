''' <summary>
''' Form1 (USB memory screen) as Form5 opens it, with memories of the WMI stand-in: folders under
''' WB_USB_ROOT (TestUI.Usb) with "name.usb" beside them. The share \\tmp\name is /tmp/name under MONO_IOMAP=all.
''' </summary>
<Collection("WinForms")>
Public Class Form1Tests
    Implements IDisposable

    Private m_Main As Form5
    Private m_Form As Form1

    ''' <summary>The console started on an installation with the authentication, memory and extended functions.</summary>
    Public Sub New()
        Init(True, True, True)
        NewShare(False)
        ' Each test that needs a different limit calls Setting again before opening Form1.
        ' Init_Refuses uses USB=1 and LetThisPC uses UserPC=1.
        Setting("USB=10", "UserPC=2")
        m_Main = StartWith("pw")
        Done()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Main.Close()
        ' This removes the symbolic links under Usb, such as the R link to /proc/1 made in
        ' Init_Refuses, so they are not left behind for later tests.
        Process.Start("find", Usb & " -type l -delete").WaitForExit()
        Done()
    End Sub

#Region "helpers"
    Private Sub Setting(ParamArray system() As String)
        Directory.CreateDirectory(Path.GetDirectoryName(EnvFile("Setting.ini")))
        ' The whole file is replaced with a single [System] section. Setting("USB=1") therefore
        ' also drops the UserPC line written earlier.
        File.WriteAllText(EnvFile("Setting.ini"), "[System]" & vbLf & String.Join(vbLf, system) & vbLf)
    End Sub

    ''' <summary>A plugged-in memory: its folder and the file beside it.</summary>
    Private Function Stick(ByVal name As String, ByVal serial As String) As String
        Dim d As String = Path.Combine(Usb, name)
        Directory.CreateDirectory(d)
        ' The folder is the drive and the .usb file gives its serial, maker and model. An
        ' unregistered memory shows MakerB and ModelB from here in Open_ListsMemories.
        File.WriteAllText(d & ".usb", "SerialNumber=" & serial & vbLf & "Manufacturer=Maker" & name & vbLf & "Model=Model" & name & vbLf)
        Return d
    End Function

    ''' <summary>Rows of USBData in a share's Info5.dat: ID, Num, User, Invalid, LogonUser.</summary>
    Private Sub Seed(ByVal share As String, ParamArray rows()() As Object)
        If Not File.Exists(EnvFile(INFO_DB, share)) Then
            Directory.CreateDirectory(Path.GetDirectoryName(EnvFile(INFO_DB, share)))
            ' The database is made only the first time a share is seeded, so later Seed calls add
            ' rows to the same USBData table.
            Assert.True(MakeInfoDB(EnvFile(INFO_DB, share)))
        End If
        Dim cn As ADODB.Connection = Nothing
        Assert.True(ConnectSelectDB(cn, EnvFile(INFO_DB, share)))
        For Each r As Object() In rows
            ' The five values of each row are bound in order to the five ? marks. The remaining
            ' columns are fixed, and a date in Invalid makes the memory refused, as SN-X shows.
            NewCommand(cn, "INSERT INTO USBData([ID],[Purchase],[Maker],[Mode],[Num],[Type],[User],[PCs],[Halt],[Invalid],[Note],[UseDateS],[UseDateE],[Func],[LogonUser],[LogonDom]) VALUES (?,#2020/01/01#,'M','X',?,0,?,0,0,?,'lost',#2020/01/01#,#2099/12/31#,1,?,'')", r).Execute()
        Next
        cn.Close()
    End Sub

    ''' <summary>A field of a memory's row in the local Info5.dat the screen has open: "" when null or no row.</summary>
    Private Function Local(ByVal id As String, ByVal col As String) As String
        Return String.Concat(Query(Nothing, "SELECT [" & col & "] FROM USBData WHERE [ID]=?", id))
    End Function

    ''' <summary>Opens Form1 from Form5's USBメモリ管理 on a memory, runs the steps on it and closes it.</summary>
    Private Sub Open(ByVal drive As String, ByVal steps As Action)
        ' The answer is set up before the menu click because Form5's handler calls ShowDialog and
        ' does not return until Form1 closes. The steps therefore run while the dialog is open.
        Answer(Of Form1)(Sub(f)
                             m_Form = f
                             f.ComboDrive.SelectedItem = drive
                             steps()
                             f.Close()
                         End Sub)
        m_Main.USBメモリ管理UToolStripMenuItem.PerformClick()
        Done()
    End Sub

    Private Function Row(ByVal i As Integer) As String
        ' Column 1 of ListView3 holds the values. The tests read row 1 as maker, 2 as model, 3 as
        ' Num and 5 as user.
        Return m_Form.ListView3.Items(i).SubItems(1).Text
    End Function

    Private Function State(ByVal name As String) As String
        For Each item As ListViewItem In m_Form.ListView1.Items
            If item.Text = name Then Return item.SubItems(1).Text
        Next
        ' Nothing rather than "" tells a missing state row apart from an empty one.
        Return Nothing
    End Function

    Private Sub AnswerMsg(ByVal result As DialogResult)
        Answer(Of FormMsg)(Sub(m)
                               ' Only the Yes path records the message text here and answers
                               ' through Button2.
                               If result <> DialogResult.Yes Then Ok(m) : Return
                               Messages.Add(m.Label1.Text)
                               m.Button2.PerformClick()
                           End Sub)
    End Sub

    ''' <summary>Initializes the selected memory; a new one is registered through Form4 with its defaults.</summary>
    Private Sub InitMemory(Optional ByVal bNew As Boolean = False)
        If bNew Then Answer(Of Form4)(Sub(f) f.ButtonOK.PerformClick())
        AnswerMsg(DialogResult.OK)
        ' The answers for Form4 and the message are queued before the click, since the dialogs
        ' opened by initialization block the click until answered.
        m_Form.ButtonInit.PerformClick()
    End Sub

    ''' <summary>Lends the memory through Form4; bAsked answers Yes to the question that Form4's OK asks.</summary>
    Private Sub Lend(ByVal user As String, ByVal logon As String, Optional ByVal bAsked As Boolean = False)
        Answer(Of Form4)(Sub(f)
                             f.TxtUser.Text = user
                             f.TxtLogonUser.Text = logon
                             f.ButtonOK.PerformClick()
                         End Sub)
        ' The question is asked only when the logon user is already lent another key, so tests
        ' without a duplicate must leave bAsked False.
        If bAsked Then AnswerMsg(DialogResult.Yes)
        m_Form.ButtonUser.PerformClick()
    End Sub

    Private Function Sys(ByVal drive As String, ByVal file As String) As String
        Return Path.Combine(drive, "wbUSBSys", file)
    End Function
#End Region

    <Fact>
    Public Sub Open_ListsMemories_ShowsRecord_AndEmptyRowsForUnregistered()
        Seed(Share, New Object() {"SN-A", "A001", "佐藤", Nothing, ""})
        Dim a As String = Stick("A", "SN-A")
        Dim b As String = Stick("B", "SN-B")
        Open(a, Sub()
                    ' Both folders are listed in the order they were made, and the memory passed
                    ' to Open is the one selected.
                    Assert.Equal(New Object() {a, b}, m_Form.ComboDrive.Items.Cast(Of Object).ToArray())
                    Assert.Equal("SN-A", m_Form.TxtUSBID.Text)
                    Assert.Equal("A001", Row(3))
                    Assert.Equal("佐藤", Row(5))
                    ' A memory that is registered but not yet initialized has no system files and
                    ' no data area.
                    Assert.Equal("未初期化", State("システム"))
                    Assert.Equal("なし", State("データ領域"))

                    ' Changing the selection reloads the record. B has no USBData row, so every
                    ' record row should clear.
                    m_Form.ComboDrive.SelectedItem = b
                    Assert.Equal("SN-B", m_Form.TxtUSBID.Text)
                    Assert.Equal("MakerB", Row(1))
                    Assert.Equal("ModelB", Row(2))
                    ' The previous memory's user is not carried over to the unregistered one.
                    For Each i As Integer In {0, 3, 4, 5, 6, 7, 8, 9}
                        Assert.Equal("", Row(i))
                    Next
                End Sub)
    End Sub

    <Fact>
    Public Sub Init_RegistersAndPreparesMemory_ThatTheClientChecksAccept()
        Directory.CreateDirectory(Path.GetDirectoryName(EnvFile("Setting4.ini")))
        ' keep.txt is on the exception list, so initialization must leave it at the root while
        ' stray.txt and folder are removed.
        File.WriteAllText(EnvFile("Setting4.ini"), "[exception]" & vbLf & "file-1=keep.txt" & vbLf)
        Dim a As String = Stick("A", "SN-A")
        File.WriteAllText(Path.Combine(a, "stray.txt"), "x")
        File.WriteAllText(Path.Combine(a, "keep.txt"), "x")
        Directory.CreateDirectory(Path.Combine(a, "folder"))
        File.WriteAllText(Path.Combine(a, "wbUSBData"), "data")
        Open(a, Sub()
                    Assert.Equal("あり", State("不要なファイル"))
                    InitMemory(True)
                    ' The maker comes from the .usb file and Num from Form4's default for the
                    ' first memory.
                    Assert.Equal("MakerA", Local("SN-A", "Maker"))
                    Assert.Equal("001", Local("SN-A", "Num"))
                    Assert.Equal("正常", State("システム"))
                    Assert.True(m_Form.ButtonUser.Enabled)
                End Sub)

        ' Single fails if initialization showed any message other than the completion message.
        Assert.Equal("「USBメモリの初期化」を終了しました。", Messages.Single())
        ' CheckUSBSystem01: every "name,length" line of ggg.dat names a file of that length.
        Assert.Equal({"Info.dat,132", "eee.dat,8192", "aaa.dat,8192"}, File.ReadAllLines(Sys(a, "ggg.dat")))
        For Each f As String In {"Info.dat", "eee.dat", "aaa.dat"}
            ' Info.dat must be 132 bytes and the other two files 8192 bytes, matching the lengths
            ' listed in ggg.dat.
            Assert.Equal(If(f = "Info.dat", 132, 8192), New FileInfo(Sys(a, f)).Length)
        Next
        ' CheckUSBSystem02: only wbUSBSys, wbUSBData and the exception list stay at the root.
        Assert.Equal({"keep.txt", "wbUSBData", "wbUSBSys"}, Directory.GetFileSystemEntries(a).Select(Function(p) Path.GetFileName(p)).OrderBy(Function(s) s, StringComparer.Ordinal).ToArray())
    End Sub

    <Fact>
    Public Sub Init_RefusesInvalid_Unwritable_AndBeyondMaxUSB()
        ' With USB=1 and SN-X already in USBData, the limit is reached, so the unregistered N is
        ' refused.
        Setting("USB=1")
        Seed(Share, New Object() {"SN-X", "X001", "", #2021/01/01#, ""})
        Dim x As String = Stick("X", "SN-X")
        Dim n As String = Stick("N", "SN-N")
        ' A memory that cannot be written: its folder is on a read-only file system.
        Dim ro As String = Path.Combine(Usb, "R")
        Directory.CreateDirectory(ro)
        ' Creating and then deleting the folder leaves the path free for the link below. A link to
        ' /proc/1 gives a folder that cannot be written.
        Directory.Delete(ro)
        File.WriteAllText(ro & ".usb", "SerialNumber=SN-R" & vbLf)
        Process.Start("ln", "-s /proc/1 " & ro).WaitForExit()
        Open(x, Sub()
                    Assert.Equal("このUSBメモリは使用できません", m_Form.LblInfo.Text)
                    AnswerMsg(DialogResult.OK)
                    m_Form.ButtonInit.PerformClick()
                    m_Form.ComboDrive.SelectedItem = n
                    AnswerMsg(DialogResult.OK)
                    m_Form.ButtonInit.PerformClick()
                    ' No row for SN-N shows that the refusal happened before registration.
                    Assert.Equal("", Local("SN-N", "ID"))
                End Sub)
        Assert.Equal({"このUSBメモリは使用できません。", "管理可能なUSBメモリの上限に達しました。"}, Messages)
        Assert.False(Directory.Exists(Path.Combine(x, "wbUSBSys")))
        Assert.False(Directory.Exists(Path.Combine(n, "wbUSBSys")))

        ' Raising the limit again lets the R memory get past the count check and reach the write
        ' check.
        Setting("USB=10")
        Open(ro, Sub()
                     AnswerMsg(DialogResult.OK)
                     m_Form.ButtonInit.PerformClick()
                 End Sub)
        Assert.Equal("USBメモリに書き込みできません。", Messages.Single())
    End Sub

    <Fact>
    Public Sub Lend_WritesUserToMemoryAndRecord_AsksAboutDuplicateLogon_RemovesSetting6Section()
        ' SN-B is already lent to logon user yamada, so lending SN-A to yamada as well raises the
        ' duplicate question.
        Seed(Share, New Object() {"SN-A", "A001", "", Nothing, ""}, New Object() {"SN-B", "B001", "鈴木", Nothing, "yamada"})
        Dim hash As String = makeMD5("SN-A")
        ' The section named by the MD5 of SN-A must be removed when the key is lent. The [other]
        ' section must stay.
        File.WriteAllText(EnvFile("Setting6.dat"), "[" & hash & "]" & vbLf & "Mode=0" & vbLf & "[other]" & vbLf & "Mode=0" & vbLf)
        Dim a As String = Stick("A", "SN-A")
        Open(a, Sub()
                    InitMemory()
                    Lend("山田太郎", "yamada", True)
                    Assert.Equal("山田太郎", Local("SN-A", "User"))
                    Assert.Equal("yamada", Local("SN-A", "LogonUser"))
                    Assert.Equal("山田太郎", Row(5))
                    Assert.Equal("正常", State("システム"))
                End Sub)

        ' Messages(0) is the initialization message recorded by InitMemory, so the duplicate
        ' question is the second entry.
        Assert.Equal("同じユーザーの認証キーが複数になります。" & vbCrLf & "作成しますか？", Messages(1))
        ' Info.dat: the name reversed in bytes 0-119 and its length in byte 120, as LoadUserName reads it.
        Assert.Equal("山田太郎", LoadUserName(Sys(a, "Info.dat")))
        ' Byte 120 holds the name length: 4 for the four characters of 山田太郎.
        Assert.Equal(4, File.ReadAllBytes(Sys(a, "Info.dat"))(120))
        Dim text As String = File.ReadAllText(EnvFile("Setting6.dat"))
        Assert.DoesNotContain(hash, text)
        Assert.Contains("[other]", text)
        ' A closed screen saves its location back to the share.
        Assert.Equal({"山田太郎"}, Query(EnvFile(INFO_DB), "SELECT [User] FROM USBData WHERE [ID]=?", "SN-A"))
        ' No info.lok after the close shows that the screen released the share when it saved.
        Assert.False(File.Exists(EnvFile("info.lok")))
    End Sub

    <Fact>
    Public Sub LetThisPC_AddsItToMemoryAndRecord_UpToUserPC_AndFormDShowsIt()
        Setting("USB=10", "UserPC=1")
        Seed(Share, New Object() {"SN-A", "A001", "佐藤", Nothing, ""})
        Dim a As String = Stick("A", "SN-A")
        Open(a, Sub()
                    InitMemory()
                    Lend("佐藤", "")
                    m_Form.ButtonLet.PerformClick()

                    ' The MAC is taken from the screen's own PC list so that it can be compared
                    ' with what FormD shows.
                    Dim mac As String = m_Form.m_dtPCInfo(0).sMAC(0)
                    Assert.Equal(1, m_Form.m_nPCInfo)
                    Assert.Equal(Environment.MachineName, m_Form.m_dtPCInfo(0).sPCName)
                    Assert.Equal("1", Local("SN-A", "PCs"))
                    Assert.Equal("正常", State("システム"))

                    Dim shown As String = Nothing
                    Answer(Of FormD)(Sub(f)
                                         ' Subitems 3 and 13 of FormD's first row are read as the
                                         ' PC name and the MAC.
                                         shown = f.ListView1.Items(0).SubItems(3).Text & "|" & f.ListView1.Items(0).SubItems(13).Text
                                         f.Close()
                                     End Sub)
                    m_Form.個人PC情報PToolStripMenuItem.PerformClick()
                    Assert.Equal(Environment.MachineName & "|" & mac, shown)

                    ' Another PC is refused beyond UserPC; the same PC only replaces its entry.
                    Dim eee As String = Sys(a, "eee.dat")
                    Dim sjis As Text.Encoding = Text.Encoding.GetEncoding("shift_jis")
                    Dim bytes() As Byte = sjis.GetBytes(sjis.GetString(File.ReadAllBytes(eee)).Replace("PCName=" & Environment.MachineName, "PCName=OTHER"))
                    ' Replacing text in Shift_JIS can change the byte count. ReDim Preserve to
                    ' index 8191 gives back the 8192-byte length that ggg.dat records for eee.dat.
                    ReDim Preserve bytes(8191)
                    File.WriteAllBytes(eee, bytes)
                    ' The refresh reads the edited eee.dat, so the stored PC now counts as OTHER
                    ' and this PC is a second one.
                    m_Form.USBメモリ情報の更新ToolStripMenuItem.PerformClick()
                    AnswerMsg(DialogResult.OK)
                    m_Form.ButtonLet.PerformClick()
                    Assert.Equal("個人PCは 1 台まで登録できます。", Messages.Last())
                    ' The refused PC leaves the single stored entry unchanged.
                    Assert.Equal("OTHER", m_Form.m_dtPCInfo(0).sPCName)
                    Assert.Equal(1, m_Form.m_nPCInfo)
                End Sub)
    End Sub

    <Fact>
    Public Sub Return_LiftInvalidation_AndChangeFromContextMenu()
        Seed(Share, New Object() {"SN-A", "A001", "佐藤", Nothing, ""}, New Object() {"SN-X", "X001", "", #2021/01/01#, ""})
        Dim a As String = Stick("A", "SN-A")
        Dim x As String = Stick("X", "SN-X")
        Open(a, Sub()
                    InitMemory()
                    Lend("佐藤", "")
                    m_Form.ButtonLet.PerformClick()
                    ' wbUSBData is written again so the test can check that the return removes it.
                    File.WriteAllText(Path.Combine(a, "wbUSBData"), "data")
                    m_Form.ButtonReturn.PerformClick()

                    Assert.Equal("", LoadUserName(Sys(a, "Info.dat")))
                    Assert.False(File.Exists(Path.Combine(a, "wbUSBData")))
                    Assert.Equal("", Local("SN-A", "User"))
                    Assert.Equal("0", Local("SN-A", "PCs"))
                    Assert.Equal(0, m_Form.m_nPCInfo)
                    ' ＰＣ許可, then the return: clearing the user (許可) and the return itself (返却).
                    Assert.EndsWith("5 2 3", String.Join(" ", Query(Nothing, "SELECT [UpMode] FROM LogData WHERE [ID]=?", "SN-A")))

                    Assert.Same(m_Form.ContextMenuStrip1, m_Form.ListView3.ContextMenuStrip)
                    Answer(Of Form4)(Sub(f)
                                         ' TxtData3 is the box saved to the Mode column.
                                         f.TxtData3.Text = "NEWMODEL"
                                         f.ButtonOK.PerformClick()
                                     End Sub)
                    m_Form.変更EToolStripMenuItem.PerformClick()
                    Assert.Equal("NEWMODEL", Local("SN-A", "Mode"))

                    m_Form.ComboDrive.SelectedItem = x
                    ' X has an Invalid date in its record, so the menu item to lift it is enabled.
                    Assert.True(m_Form.使用禁止を解くUToolStripMenuItem.Enabled)
                    Answer(Of Form4)(Sub(f) f.ButtonOK.PerformClick())
                    m_Form.使用禁止を解くUToolStripMenuItem.PerformClick()
                    ' Lifting clears Invalid, the warning label and the menu item together.
                    Assert.Equal("", Local("SN-X", "Invalid"))
                    Assert.Equal("", m_Form.LblInfo.Text)
                    Assert.False(m_Form.使用禁止を解くUToolStripMenuItem.Enabled)
                End Sub)
    End Sub

    <Fact>
    Public Sub Eject_AndSwitchLocation()
        ' The second share is named after the test's own share plus "o", giving it separate Env
        ' files.
        Dim other As String = Share & "o"
        Seed(Share, New Object() {"SN-A", "A001", "", Nothing, ""})
        ' The same serial is registered with a different Num in the other share, so the Num shown
        ' tells which location is in force.
        Seed(other, New Object() {"SN-A", "OTHER1", "", Nothing, ""})
        File.WriteAllText(EnvFile("Setting.ini", other), "[System]" & vbLf & "USB=10" & vbLf)
        AddLocation("支店", other)
        Dim a As String = Stick("A", "SN-A")
        Dim b As String = Stick("B", "SN-B")
        Open(a, Sub()
                    Assert.Equal("A001", Row(3))
                    m_Form.参照OToolStripMenuItem.PerformClick()
                    ' The item at index 1 is taken as the added location, since OTHER1 from its
                    ' share is shown afterwards.
                    m_Form.m_RefMenu.Items(1).PerformClick()
                    Assert.Equal("OTHER1", Row(3))

                    m_Form.ButtonOut.PerformClick()
                    ' After the eject only B is left, and it becomes the selected memory.
                    Assert.Equal(New Object() {b}, m_Form.ComboDrive.Items.Cast(Of Object).ToArray())
                    Assert.Equal("SN-B", m_Form.TxtUSBID.Text)
                End Sub)
    End Sub

End Class

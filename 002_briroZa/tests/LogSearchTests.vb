''' <summary>使用記録の検索: client logs on the share, collected and listed through Form5 and Form6.</summary>
Public Class LogSearchTests

    ''' <summary>A fresh installation, with the memory function and no authentication, and share; console started.</summary>
    Private Shared Function Start(Optional strHold As String = "") As Form5
        ' Memory function on, authentication off, as the rows' groups and hidden USB認証 below rely
        ' on.
        Init(bMemory:=True)
        ' False keeps the installation Init has just made.
        Dim env As String = NewShare(False)
        ' DataHold is written to the share's Setting.ini only when given, so otherwise the default
        ' retention holds.
        If strHold <> "" Then WritePrivateProfileString("Info", "DataHold", strHold, env & "Setting.ini")
        Dim f As Form5 = StartWith("pass")
        ' Checks that the password answer was used before the test goes on.
        Done()
        Return f
    End Function

    ''' <summary>A log as 001 writes and uploads it: Shift_JIS, tab-separated, .inf once complete.</summary>
    Private Shared Function WriteLog(strShare As String, strHost As String, strName As String, bInf As Boolean, ParamArray lines() As String) As String
        ' The path under /tmp stands for \\tmp\share\Log\host as the console reaches it.
        Dim dir As String = String.Format("/tmp/{0}/Log/{1}/", strShare, strHost)
        Directory.CreateDirectory(dir)
        File.WriteAllLines(dir & strName & ".dat", lines, Text.Encoding.GetEncoding("shift_jis"))
        If bInf Then File.Create(dir & strName & ".inf").Close()
        ' The .inf path is returned even when it is not made, so a test can create it later to
        ' complete the log.
        Return dir & strName & ".inf"
    End Function

    Private Shared Function L(iDay As Integer, iSec As Integer, ParamArray fields() As String) As String
        ' L(1, 5, ...) gives yesterday at 10:00:05 followed by the tab-joined fields, and the
        ' seconds order rows within a day.
        Return Today.AddDays(-iDay).AddHours(10).AddSeconds(iSec).ToString("yyyy/MM/dd HH:mm:ss") & vbTab & String.Join(vbTab, fields)
    End Function

    ''' <summary>Searches through the menu and Form6; returns "kind|op|pc|user|usb|file|group" rows.</summary>
    Private Shared Function Search(f As Form5, Optional strOps As String = "123", Optional iFrom As Integer = 60, Optional iTo As Integer = 0,
                                   Optional strFile As String = "", Optional strUser As String = "", Optional strPC As String = "",
                                   Optional strGroup As String = "") As List(Of String)
        Answer(Of Form6)(Sub(d)
                             ' Pending messages run before the conditions are set.
                             Application.DoEvents()
                             d.DTStart.Value = Today.AddDays(-iFrom)
                             d.DTEnd.Value = Today.AddDays(-iTo)
                             ' The digits 1, 2 and 3 tick ChkOp2, ChkOp3 and ChkOp4, so "13" ticks
                             ' the first and the third.
                             d.ChkOp2.Checked = strOps.Contains("1")
                             d.ChkOp3.Checked = strOps.Contains("2")
                             d.ChkOp4.Checked = strOps.Contains("3")
                             d.TxtFile.Text = strFile
                             d.TxtUser.Text = strUser
                             d.TxtPC.Text = strPC
                             d.CmbGroup.SelectedItem = strGroup
                             d.ButtonOK.PerformClick()
                         End Sub)
        f.使用記録の検索SToolStripMenuItem.PerformClick()
        Done()
        Dim rows As New List(Of String)
        ' MaxValue lets the first row pass, and each later row must be no newer than the one
        ' before.
        Dim dtLast As Date = Date.MaxValue
        For Each it As ListViewItem In f.ListViewLog.Items
            Dim dt As Date = CDate(it.Text)
            Assert.True(dt <= dtLast, "newest first")
            dtLast = dt
            ' Skip(1) drops the date column, and the rest are joined as
            ' kind|op|pc|user|usb|file|group.
            rows.Add(String.Join("|", it.SubItems.Cast(Of ListViewItem.ListViewSubItem).Skip(1).Select(Function(s) s.Text)))
        Next
        Return rows
    End Function

    Private Shared Sub SameRows(expected As IEnumerable(Of String), actual As List(Of String))
        ' Sorting both sides ignores the order of rows that share a time.
        Assert.Equal(expected.OrderBy(Function(s) s, StringComparer.Ordinal), actual.OrderBy(Function(s) s, StringComparer.Ordinal))
    End Sub

    <Fact>
    Public Sub SessionLogsOfTwoHosts_ListedOnceEach()
        Dim f As Form5 = Start()
        WriteLog(Share, "PC-A", "V202601011000", True,
                 L(0, 0, "B1", "PC-A", "taro", "KEY-A", "山田太郎"),
                 L(0, 1, "C", "1", "F:\報告.txt"),
                 L(0, 2, "C", "3", "F:\報告.txt"),
                 L(0, 3, "C", "4", "F:\old.txt"),
                 L(0, 4, "C", "5", "F:\new.txt"),
                 L(0, 5, "C", "2", "F:\new.txt"),
                 L(0, 6, "D", "ネットワークの異常を検知"),
                 L(0, 7, "B2"))
        WriteLog(Share, "PC-B", "V202601011100", True,
                 L(0, 10, "B1", "PC-B", "hanako", "KEY-B", ""),
                 L(0, 11, "C", "1", "F:\b.doc"),
                 L(0, 12, "B2"))
        ' Modes 1 and 5 read as 作成, 3 as 確認, 4 and 2 as 削除; B1's PC, user and key carry to every
        ' later row of its log.
        Dim expected() As String = {
            "USBメモリ使用|使用開始|PC-A|taro|KEY-A||自グループ",
            "ファイル操作|作成|PC-A|taro|KEY-A|F:\報告.txt|自グループ",
            "ファイル操作|確認|PC-A|taro|KEY-A|F:\報告.txt|自グループ",
            "ファイル操作|削除|PC-A|taro|KEY-A|F:\old.txt|自グループ",
            "ファイル操作|作成|PC-A|taro|KEY-A|F:\new.txt|自グループ",
            "ファイル操作|削除|PC-A|taro|KEY-A|F:\new.txt|自グループ",
            "システム通知||PC-A|taro|KEY-A|ネットワークの異常を検知|自グループ",
            "USBメモリ使用|使用終了|PC-A|taro|KEY-A||自グループ",
            "USBメモリ使用|使用開始|PC-B|hanako|KEY-B||自グループ",
            "ファイル操作|作成|PC-B|hanako|KEY-B|F:\b.doc|自グループ",
            "USBメモリ使用|使用終了|PC-B|hanako|KEY-B||自グループ"}
        SameRows(expected, Search(f))
        ' A second search lists the same rows, not the collected ones again.
        SameRows(expected, Search(f))
        f.Close()
    End Sub

    <Fact>
    Public Sub Rules_IncompleteLogWaitsForInf_MalformedLineSkipped()
        Dim f As Form5 = Start()
        Dim inf As String = WriteLog(Share, "PC-A", "V202601011000", False,
                                     L(0, 0, "B1", "PC-A", "taro", "KEY-A", ""),
                                     "2026/13/45 99:00:00" & vbTab & "D" & vbTab & "bad date",
                                     L(0, 1, "C", "9", "F:\bad-mode.txt"),
                                     L(0, 2, "X"),
                                     "garbage",
                                     L(0, 3, "C", "1", "F:\ok.txt"))
        ' Without the .inf the log is not collected at all.
        Assert.Empty(Search(f))
        File.Create(inf).Close()
        ' Only B1 and the mode-1 line remain: the impossible date, mode 9, kind X and the line
        ' without tabs are dropped.
        SameRows({"USBメモリ使用|使用開始|PC-A|taro|KEY-A||自グループ", "ファイル操作|作成|PC-A|taro|KEY-A|F:\ok.txt|自グループ"}, Search(f))
        f.Close()
    End Sub

    <Fact>
    Public Sub EachConditionNarrows_Form6RefusesBadInput()
        Dim f As Form5 = Start()
        WriteLog(Share, "PC-A", "V202601011000", True,
                 L(3, 0, "B1", "PC-A", "taro", "KEY-A", ""),
                 L(3, 1, "C", "1", "F:\old-report.txt"),
                 L(0, 0, "D", "notice"))
        WriteLog(Share, "PC-B", "V202601011100", True,
                 L(0, 1, "B1", "PC-B", "hanako", "KEY-B", ""),
                 L(0, 2, "C", "3", "F:\plan.txt"))
        ' Three rows from PC-A (two of them three days old) and two from PC-B.
        Assert.Equal(5, Search(f).Count)
        ' From yesterday on, the two three-day-old rows drop out.
        Assert.Equal(3, Search(f, iFrom:=1).Count)
        ' From five to two days ago, only the two three-day-old rows remain.
        Assert.Equal(2, Search(f, iFrom:=5, iTo:=2).Count)
        SameRows({"USBメモリ使用|使用開始|PC-A|taro|KEY-A||自グループ", "USBメモリ使用|使用開始|PC-B|hanako|KEY-B||自グループ"}, Search(f, "1"))
        Assert.Equal(2, Search(f, "2").Count)
        SameRows({"システム通知||PC-A|taro|KEY-A|notice|自グループ"}, Search(f, "3"))
        ' The file condition matches part of the name without case: "REPORT" finds old-report.
        SameRows({"ファイル操作|作成|PC-A|taro|KEY-A|F:\old-report.txt|自グループ"}, Search(f, strFile:="REPORT"))
        Assert.Equal(2, Search(f, strUser:="hana").Count)
        ' "pc-a" finds PC-A's three rows whatever the case.
        Assert.Equal(3, Search(f, strPC:="pc-a").Count)
        ' グループ: a checked reference location's log of the same PC is left out of 自グループ's rows.
        Dim strOwn As String = Share
        ' NewShare redirects g_ShareName, so it is restored to the console's own share below.
        NewShare(False)
        AddLocation("営業部", Share, True)
        WriteLog(Share, "PC-A", "V202601011200", True, L(0, 3, "D", "ref"))
        g_ShareName = strOwn
        ' The reference location's row "ref" for PC-A is not counted among 自グループ's three.
        Assert.Equal(3, Search(f, strPC:="pc-a", strGroup:=MY_GROUP).Count)

        ' Form6 comes back with the previous conditions. An end before the start, and no operation
        ' box (USB認証 is hidden, and unticked without the authentication function), keep it open;
        ' Cancel leaves the list.
        Dim bOpen As Boolean
        Dim strPrev As String = ""
        Answer(Of Form6)(Sub(d)
                             Application.DoEvents()
                             strPrev = d.TxtPC.Text & "|" & d.CmbGroup.Text & "|" & String.Join(",", d.CmbGroup.Items.Cast(Of String))
                             d.DTStart.Value = Today
                             d.DTEnd.Value = Today.AddDays(-1)
                             d.ButtonOK.PerformClick()
                             bOpen = d.Visible AndAlso d.DialogResult = DialogResult.None
                             d.DTEnd.Value = Today
                             d.ChkOp2.Checked = False : d.ChkOp3.Checked = False : d.ChkOp4.Checked = False
                             ' Queued so the click runs after this answer has returned.
                             d.BeginInvoke(New MethodInvoker(AddressOf d.ButtonOK.PerformClick))
                         End Sub)
        Answer(Of FormMsg)(AddressOf Ok)
        Answer(Of Form6)(Sub(d)
                             ' This step fits the same Form6, still open after the warning.
                             bOpen = bOpen AndAlso d.DialogResult = DialogResult.None
                             d.ButtonCancel.PerformClick()
                         End Sub)
        f.使用記録の検索SToolStripMenuItem.PerformClick()
        Done()
        ' The list of groups is a blank entry, 自グループ, then the reference location.
        Assert.Equal("pc-a|自グループ|,自グループ,営業部", strPrev)
        Assert.True(bOpen)
        Assert.Equal("操作 が選択されていません。", Messages(0))
        ' Cancel keeps the list of the previous search, three rows.
        Assert.Equal(3, f.ListViewLog.Items.Count)
        f.Close()
    End Sub

    <Fact>
    Public Sub RowsPastRetentionGone_ChangedRetentionApplies()
        ' Retention of 30 days.
        Dim f As Form5 = Start("30")
        WriteLog(Share, "PC-A", "V202601011000", True,
                 L(40, 0, "D", "d40"), L(10, 0, "D", "d10"), L(0, 0, "D", "d0"))
        ' d40 is past 30 days and is gone, so d10 and d0 remain.
        SameRows({"システム通知||PC-A|||d10|自グループ", "システム通知||PC-A|||d0|自グループ"}, Search(f, "3"))

        ' 環境設定: 7 days. Form3 clears the day of the last deletion, so it runs again today.
        Answer(Of Form3)(Sub(d)
                             ' With 7 days, d10 also falls outside.
                             d.TxtHold.Text = "7"
                             d.ButtonOK.PerformClick()
                         End Sub)
        f.環境設定EToolStripMenuItem.PerformClick()
        Done()
        Assert.Equal(7, g_iHold)
        SameRows({"システム通知||PC-A|||d0|自グループ"}, Search(f, "3"))
        f.Close()
    End Sub

    <Fact>
    Public Sub CheckedReferenceLocationCollected_UncheckedNot()
        Dim f As Form5 = Start()
        Dim strOwn As String = Share
        NewShare(False)
        Dim strOn As String = Share
        NewShare(False)
        Dim strOff As String = Share
        ' The console is pointed back at its own share after the two NewShare calls.
        g_ShareName = strOwn
        AddLocation("営業部", strOn, True)
        AddLocation("経理部", strOff)
        WriteLog(strOn, "PC-C", "V202601011000", True, L(0, 0, "D", "on"))
        WriteLog(strOff, "PC-D", "V202601011000", True, L(0, 0, "D", "off"))
        ' Only the checked location is collected, and its rows show the location's name as the
        ' group.
        SameRows({"システム通知||PC-C|||on|営業部"}, Search(f, "3"))
        f.Close()
    End Sub

End Class

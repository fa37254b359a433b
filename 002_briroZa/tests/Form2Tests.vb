''' <summary>
''' Form2 (USB memory list) and its dialogs Form4, FormJ, FormC, as Form5 opens them. The share is
''' a folder: \\tmp\name is /tmp/name under MONO_IOMAP=all.
''' </summary>
<Collection("WinForms")>
Public Class Form2Tests
    Implements IDisposable

    ''' <summary>
    ''' The console form every test opens Form2 from; Dispose closes it along with any other open
    ''' form.
    ''' </summary>
    Private m_Main As Form5

    ''' <summary>The console started on an installation with the authentication and memory functions.</summary>
    Public Sub New()
        Init(True, True)
        NewShare(False)
        m_Main = StartWith("pw")
        Done()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The open forms are copied with ToList before closing, because each Close removes a form
        ' from Application.OpenForms while the loop is still walking it.
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            f.Close()
        Next
        Done()
    End Sub

#Region "helpers"
    ''' <summary>Writes memories into a share's Info5.dat: ID, Num, User, Halt, Invalid, UseDateE, Func.</summary>
    Private Sub Seed(ByVal share As String, ParamArray rows()() As Object)
        ' Creates the share's folder first, since MakeInfoDB is given a file path inside it.
        Directory.CreateDirectory(Path.GetDirectoryName(EnvFile(INFO_DB, share)))
        Assert.True(MakeInfoDB(EnvFile(INFO_DB, share)))
        Dim cn As ADODB.Connection = Nothing
        Assert.True(ConnectSelectDB(cn, EnvFile(INFO_DB, share)))
        For Each r As Object() In rows
            NewCommand(cn, "INSERT INTO USBData([ID],[Purchase],[Maker],[Mode],[Num],[Type],[User],[PCs],[Halt],[Invalid],[UseDateS],[UseDateE],[Func],[LogonUser],[LogonDom]) VALUES (?,#2020/01/01#,'M','X',?,0,?,0,?,?,#2020/01/01#,?,?,?,'')",
                       r(0), r(1), r(2), r(3), r(4), r(5), r(6), r(0) & "u").Execute()
        Next
        cn.Close()
    End Sub

    ''' <summary>
    ''' A far-off end date keeps a row inside its use period, so only D, which ends on 2020/02/01,
    ''' falls outside it.
    ''' </summary>
    Private Shared ReadOnly Future As Date = #2099/12/31#

    ''' <summary>The five states: invalid, halted, used, outside the period, kept by the administrator.</summary>
    Private Sub SeedStates()
        ' Row A has an Invalid date, B is halted, C has Func 3, D's period has ended and E has no
        ' user. These rows give the colours and counts the tests assert, and F's colour is never
        ' checked.
        Seed(Share, New Object() {"A", "001", "佐藤", False, #2021/05/01#, Future, 1},
                      New Object() {"B", "002", "鈴木", True, Nothing, Future, 1},
                      New Object() {"C", "003", "高橋", False, Nothing, Future, 3},
                      New Object() {"D", "004", "田中", False, Nothing, #2020/02/01#, 1},
                      New Object() {"E", "005", "", False, Nothing, Future, 1},
                      New Object() {"F", "006", "伊藤", False, Nothing, Future, 2})
    End Sub

    ''' <summary>Opens Form2 from Form5's USBメモリ一覧, runs the steps on it and closes it.</summary>
    Private Sub Open(ByVal steps As Action(Of Form2))
        ' The handler is queued before the menu click because the click is what opens Form2.
        ' Closing the form inside the handler lets the click return.
        Answer(Of Form2)(Sub(f)
                             steps(f)
                             f.Close()
                         End Sub)
        m_Main.USBメモリ一覧LToolStripMenuItem.PerformClick()
        Done()
    End Sub

    ''' <summary>Answers the next FormMsg with a result and records its text.</summary>
    Private Sub AnswerMsg(ByVal result As DialogResult)
        Answer(Of FormMsg)(Sub(m)
                               Messages.Add(m.Label1.Text)
                               ' The result picks the caption to look for: Yes gives はい, No gives
                               ' いいえ, and anything else gives OK.
                               Dim caption As String = If(result = DialogResult.Yes, "はい", If(result = DialogResult.No, "いいえ", "OK"))
                               ' StartsWith matches a visible button whose text begins with the
                               ' caption, even if the text goes on after it.
                               Find(Of Button)(m).First(Function(b) b.Visible AndAlso b.Text.StartsWith(caption)).PerformClick()
                           End Sub)
    End Sub

    Private Shared Function Row(ByVal f As Form2, ByVal id As String) As ListViewItem
        ' Returns Nothing when no row has that ID, which the delete and filter checks use to
        ' assert that a row is gone.
        Return f.ListViewUSB.Items.Cast(Of ListViewItem)().FirstOrDefault(Function(i) i.Text = id)
    End Function

    Private Shared Sub SelectRow(ByVal f As Form2, ByVal id As String)
        Row(f, id).Selected = True
        ' DoEvents lets the selection change be handled before the next menu click reads the
        ' selection.
        Application.DoEvents()
    End Sub

    Private Function LogModes(ByVal id As String) As String
        ' Joins every UpMode logged for the ID with spaces, in the order the query returns them.
        ' It gives "" when nothing was logged.
        Return String.Join(" ", Query(Nothing, "SELECT [UpMode] From LogData WHERE [ID]=?", id))
    End Function
#End Region

    <Fact>
    Public Sub ListShowsStatesFiltersCountsSortsAndSwitchesLocation()
        SeedStates()
        Dim share2 As String = Share & "2"
        ' The second share holds a single memory, Z with number 900, so after the location switch
        ' its row is easy to tell apart.
        Seed(share2, New Object() {"Z", "900", "", False, Nothing, Future, 1})
        AddLocation("拠点B", share2)
        Open(Sub(f)
                 Assert.Equal(Color.LightPink, Row(f, "A").BackColor)
                 Assert.Equal(Color.NavajoWhite, Row(f, "B").BackColor)
                 Assert.Equal(Color.LightSkyBlue, Row(f, "C").BackColor)
                 Assert.Equal(Color.LightGreen, Row(f, "D").BackColor)
                 ' E has no user, so its row keeps the list's own background instead of a state
                 ' colour.
                 Assert.Equal(f.ListViewUSB.BackColor, Row(f, "E").BackColor)
                 Assert.Equal("003", Row(f, "C").SubItems(4).Text)
                 Assert.Equal("認証/暗号化", Row(f, "C").SubItems(7).Text)
                 Assert.Equal("Cu", Row(f, "C").SubItems(8).Text)
                 Assert.Equal("全 6 件", f.ToolStripStatusLabel1.Text)
                 Assert.Equal("使用中 2 件", f.ToolStripStatusLabel2.Text)
                 Assert.Equal("使用禁止 1 件", f.ToolStripStatusLabel5.Text)
                 ' While Form2 shows a share, that share holds the info.lok file.
                 Assert.True(File.Exists(EnvFile("info.lok")))

                 ' The first click of 使用中 drops two of the six rows, C among them, and the second
                 ' click brings all six back.
                 f.使用中ToolStripMenuItem.PerformClick()
                 Assert.Null(Row(f, "C"))
                 Assert.Equal(4, f.ListViewUSB.Items.Count)
                 f.使用中ToolStripMenuItem.PerformClick()
                 Assert.Equal(6, f.ListViewUSB.Items.Count)

                 ' OnColumnClick is protected, so it is invoked by reflection to act like a click
                 ' on the header of column 6, the user column. E, with an empty user, then sorts
                 ' first.
                 GetType(ListView).GetMethod("OnColumnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance) _
                     .Invoke(f.ListViewUSB, New Object() {New ColumnClickEventArgs(6)})
                 Assert.Equal("E", f.ListViewUSB.Items(0).Text)

                 f.参照OToolStripMenuItem.PerformClick()
                 ' Item 1 of the reference menu is the location added by AddLocation. Choosing it
                 ' moves the lock from the first share to share2 and lists Z.
                 f.m_RefMenu.Items(1).PerformClick()
                 Assert.Contains("拠点B", f.LblMsg.Text)
                 Assert.Equal("900", f.ListViewUSB.Items(0).SubItems(4).Text)
                 Assert.False(File.Exists(EnvFile("info.lok")))
                 Assert.True(File.Exists(EnvFile("info.lok", share2)))
             End Sub)
        ' Closing Form2 removes the lock of the share it was showing at the time.
        Assert.False(File.Exists(EnvFile("info.lok", share2)))
    End Sub

    <Fact>
    Public Sub AddWithReferenceListEditAndViewInvalid()
        SeedStates()
        Open(Sub(f)
                 Dim refRows As Integer = -1
                 Answer(Of Form4)(Sub(d)
                                      d.ButtonRef.PerformClick()
                                      Application.DoEvents()
                                      ' ButtonRef opens FormJ; its list holds one entry per seeded
                                      ' memory, six in all.
                                      refRows = Application.OpenForms.OfType(Of FormJ)().Single().List1.Items.Count
                                      d.TxtData5.Text = "2024/04/01"
                                      d.TxtData2.Text = "メーカーN"
                                      d.TxtData3.Text = "型番N"
                                      d.TxtData4a.Text = "K"
                                      d.TxtData4b.Text = "041"
                                      d.ButtonOK.PerformClick()
                                  End Sub)
                 f.追加ToolStripMenuItem.PerformClick()
                 Assert.Equal(6, refRows)
                 Dim added As ListViewItem = f.ListViewUSB.Items.Cast(Of ListViewItem)().Single(Function(i) i.SubItems(4).Text = "K041")
                 Assert.Equal("メーカーN", added.SubItems(2).Text)
                 ' Adding a memory logs mode 0 for the new ID.
                 Assert.Equal("0", LogModes(added.Text))

                 ' The next add proposes the following number.
                 Dim proposed As String = ""
                 Answer(Of Form4)(Sub(d)
                                      proposed = d.TxtData4a.Text & d.TxtData4b.Text
                                      d.ButtonCancel.PerformClick()
                                  End Sub)
                 f.追加ToolStripMenuItem1.PerformClick()
                 ' After K041 has been added, the next proposal is K042: the prefix stays the same
                 ' and the numeric part goes up by one.
                 Assert.Equal("K042", proposed)

                 SelectRow(f, "E")
                 Answer(Of Form4)(Sub(d)
                                      ' A valid memory opens for editing in mode 1, and saving it
                                      ' logs mode 1.
                                      Assert.Equal(1, d.m_iMode)
                                      d.TxtData2.Text = "新メーカー"
                                      d.ButtonOK.PerformClick()
                                  End Sub)
                 f.編集EToolStripMenuItem2.PerformClick()
                 Assert.Equal("新メーカー", Row(f, "E").SubItems(2).Text)
                 Assert.Equal("1", LogModes("E"))

                 ' An invalid memory opens in mode 2 and nothing is written.
                 SelectRow(f, "A")
                 Dim mode As Integer = -1
                 Answer(Of Form4)(Sub(d)
                                      mode = d.m_iMode
                                      d.ButtonOK.PerformClick()
                                  End Sub)
                 f.編集EToolStripMenuItem.PerformClick()
                 Assert.Equal(2, mode)
                 ' A stays without any log entry even though OK was pressed in mode 2.
                 Assert.Equal("", LogModes("A"))
             End Sub)
    End Sub

    <Fact>
    Public Sub UserFunctionLogonAsksWhenLogonUserIsTaken()
        SeedStates()
        Open(Sub(f)
                 SelectRow(f, "E")
                 Answer(Of Form4)(Sub(d)
                                      ' The 使用者 menu opens Form4 in mode 4 for the selected
                                      ' memory.
                                      Assert.Equal(4, d.m_iMode)
                                      d.TxtUser.Text = "山田"
                                      d.ChkMemory.Checked = True
                                      d.ChkAttest.Checked = True
                                      ' "CU" differs from C's seeded logon user "Cu" only in
                                      ' letter case, yet it still brings up the question about
                                      ' several authentication keys for the same user.
                                      d.TxtLogonUser.Text = "CU"
                                      d.ButtonOK.PerformClick()
                                  End Sub)
                 ' Yes is queued before the menu click so that the question is answered while the
                 ' dialog is still open. The save then goes ahead and logs mode 2.
                 AnswerMsg(DialogResult.Yes)
                 f.使用者ToolStripMenuItem.PerformClick()
                 Assert.Contains("同じユーザーの認証キーが複数になります。", Messages.Single())
                 Assert.Equal("山田", Row(f, "E").SubItems(6).Text)
                 Assert.Equal("認証/暗号化", Row(f, "E").SubItems(7).Text)
                 Assert.Equal("CU", Row(f, "E").SubItems(8).Text)
                 ' Once E has a user and Func 3, it takes the same LightSkyBlue colour as C.
                 Assert.Equal(Color.LightSkyBlue, Row(f, "E").BackColor)
                 Assert.Equal("2", LogModes("E"))
             End Sub)
    End Sub

    <Fact>
    Public Sub HaltResumeInvalidateLiftDeleteWithTheirCodes()
        SeedStates()
        Open(Sub(f)
                 SelectRow(f, "C")
                 f.使用停止SToolStripMenuItem.PerformClick()
                 Assert.Equal(Color.NavajoWhite, Row(f, "C").BackColor)
                 SelectRow(f, "C")
                 f.使用再開GToolStripMenuItem1.PerformClick()
                 Assert.Equal(Color.LightSkyBlue, Row(f, "C").BackColor)

                 f.すべて使用停止AToolStripMenuItem.PerformClick()
                 ' A is left out because it is invalid and keeps its LightPink colour even after
                 ' all memories are halted.
                 Assert.True(f.ListViewUSB.Items.Cast(Of ListViewItem)().Where(Function(i) i.Text <> "A").All(Function(i) i.BackColor = Color.NavajoWhite))
                 f.すべて使用再開BToolStripMenuItem.PerformClick()
                 Assert.Equal(Color.LightSkyBlue, Row(f, "C").BackColor)
                 ' Halting logs 6 and resuming logs 7. C gets 6 7 from its own commands and 6 7
                 ' again from the two all commands. B was already halted, so only the resume-all
                 ' is logged for it.
                 Assert.Equal("6 7 6 7", LogModes("C"))
                 Assert.Equal("7", LogModes("B"))

                 SelectRow(f, "D")
                 Answer(Of Form4)(Sub(d)
                                      ' An invalidation opens Form4 in mode 3, and the date and
                                      ' reason typed there fill sub-items 10 and 11.
                                      Assert.Equal(3, d.m_iMode)
                                      d.TxtNO1.Text = "2024/04/01"
                                      d.TxtNO2.Text = "紛失"
                                      d.ButtonOK.PerformClick()
                                  End Sub)
                 f.無効IToolStripMenuItem.PerformClick()
                 Assert.Equal(Color.LightPink, Row(f, "D").BackColor)
                 Assert.Equal("2024/04/01", Row(f, "D").SubItems(10).Text)
                 Assert.Equal("紛失", Row(f, "D").SubItems(11).Text)
                 SelectRow(f, "D")
                 ' Once the selected row is invalid, the same menu item turns into the lift
                 ' command, which opens Form4 in mode 5.
                 Assert.Equal("無効解除(&I)...", f.無効ToolStripMenuItem.Text)
                 Answer(Of Form4)(Sub(d)
                                      Assert.Equal(5, d.m_iMode)
                                      d.TxtNO1.Text = "2024/05/01"
                                      d.TxtNO2.Text = "発見"
                                      d.ButtonOK.PerformClick()
                                  End Sub)
                 f.無効ToolStripMenuItem.PerformClick()
                 Assert.Equal("", Row(f, "D").SubItems(10).Text)
                 ' D's log reads halt-all 6, resume-all 7, invalidate 4 and lift 8.
                 Assert.Equal("6 7 4 8", LogModes("D"))

                 SelectRow(f, "E")
                 f.削除ToolStripMenuItem1.PerformClick()
                 Assert.Null(Row(f, "E"))
                 ' Deleting E logs 9 after the 6 7 left by the all commands, and its row leaves
                 ' the list.
                 Assert.Equal("6 7 9", LogModes("E"))
             End Sub)
    End Sub

    <Fact>
    Public Sub SelectWriteExportImportUpToTheLimit()
        SeedStates()
        ' Another location that holds one memory, with room for one more.
        Dim share2 As String = Share & "2"
        Seed(share2, New Object() {"Z", "900", "", False, Nothing, Future, 1})
        ' USB=2 in the second share's Setting.ini limits that share to two memories. Since it
        ' already holds Z, only one more memory fits.
        File.WriteAllText(EnvFile("Setting.ini", share2), "[System]" & vbCrLf & "USB=2" & vbCrLf)
        AddLocation("拠点B", share2)
        Dim txt As String = Path.Combine(Root, "list.txt")
        Dim dat As String = Path.Combine(Root, "out.dat")
        Open(Sub(f)
                 f.選択ToolStripMenuItem.PerformClick()
                 Assert.Equal(6, f.ListViewUSB.CheckedItems.Count)
                 f.解除ToolStripMenuItem.PerformClick()
                 Assert.Equal(0, f.ListViewUSB.CheckedItems.Count)
                 Row(f, "A").Checked = True
                 Row(f, "C").Checked = True
                 Row(f, "E").Checked = True

                 AnswerFile(txt)
                 AnswerMsg(DialogResult.OK)
                 f.ファイル書出ToolStripMenuItem.PerformClick()
                 ' Each checked row is written in Shift_JIS as state, Num, maker, model and user.
                 ' The fixed 'M' and 'X' come from Seed, and E's user field stays empty.
                 Assert.Equal({"使用禁止,001,M,X,佐藤", "使用中,003,M,X,高橋", "管理者保管,005,M,X,"},
                              File.ReadAllLines(txt, System.Text.Encoding.GetEncoding("shift_jis")))

                 AnswerFile(dat)
                 AnswerMsg(DialogResult.OK)
                 f.エクスポートToolStripMenuItem.PerformClick()
                 Assert.Equal("エクスポートを終了しました。", Messages.Last())
                 ' The export holds one USBDataM row for each of the three checked memories.
                 Assert.Equal(3, Query(dat, "SELECT [ID] From USBDataM").Count)

                 f.参照OToolStripMenuItem.PerformClick()
                 f.m_RefMenu.Items(1).PerformClick()
                 AnswerFile(dat)
                 AnswerMsg(DialogResult.OK)
                 ' Two OK answers are queued: one for the limit message and one for the closing
                 ' summary.
                 AnswerMsg(DialogResult.OK)
                 f.インポートToolStripMenuItem.PerformClick()
                 Assert.Equal("管理可能なUSBメモリの上限に達しました。", Messages(Messages.Count - 2))
                 Assert.Contains("1/1 件追加", Messages.Last())
                 ' Import stops at the limit, so share2 ends up with Z plus one imported memory.
                 ' That memory is A, the first checked row, and its import logs mode 10.
                 Assert.Equal(2, f.ListViewUSB.Items.Count)
                 Assert.Equal("10", LogModes("A"))
             End Sub)
    End Sub

    <Fact>
    Public Sub HistoryOfOneMemoryAndOfAll()
        SeedStates()
        Open(Sub(f)
                 For Each id As String In {"C", "D"}
                     SelectRow(f, id)
                     ' Halting C and D writes one history entry for each of them.
                     f.使用停止SToolStripMenuItem1.PerformClick()
                 Next
                 ' The history's rows, each as cell() reads it.
                 Dim History = Function(cell As Func(Of ListViewItem, String)) As List(Of String)
                                   Dim rows As New List(Of String)
                                   Answer(Of FormC)(Sub(c)
                                                        rows.AddRange(c.ListView1.Items.Cast(Of ListViewItem)().Select(cell))
                                                        c.Close()
                                                    End Sub)
                                   f.変更履歴ToolStripMenuItem.PerformClick()
                                   Return rows
                               End Function
                 SelectRow(f, "C")
                 ' With C selected, the history shows only C's single entry, read as the operation
                 ' plus the number.
                 Assert.Equal({"使用停止003"}, History(Function(i) i.SubItems(3).Text & i.SubItems(7).Text))

                 f.ListViewUSB.SelectedItems.Clear()
                 Application.DoEvents()
                 ' With nothing selected, the history covers every memory. The rows are sorted
                 ' here because their order is not what is being checked.
                 Assert.Equal({"003", "004"}, History(Function(i) i.SubItems(7).Text).OrderBy(Function(s) s))

                 ' A history that cannot be read opens empty.
                 Dim cn As ADODB.Connection = Nothing
                 Assert.True(ConnectSelectDB(cn, Path.Combine(g_DataPath, "Data", INFO_DB)))
                 ' Renaming LogData makes the history query fail, and the history window then
                 ' opens with no rows. The table is renamed back right after, so later steps can
                 ' still read the log.
                 cn.Execute("ALTER TABLE LogData RENAME TO Moved")
                 Assert.Empty(History(Function(i) i.SubItems(7).Text))
                 cn.Execute("ALTER TABLE Moved RENAME TO LogData")
                 cn.Close()
             End Sub)
    End Sub

    <Fact>
    Public Sub CloseSavesListsToTheShareAndReleasesTheLock()
        SeedStates()
        Open(Sub(f)
                 SelectRow(f, "E")
                 f.使用停止SToolStripMenuItem.PerformClick()
             End Sub)
        ' After Form2 closes, the database and the four list files all exist in the share and its
        ' lock is gone.
        For Each name As String In {INFO_DB, "Setting.lst", "Setting.dat", "Setting2.lst", "Setting2.dat"}
            Assert.True(File.Exists(EnvFile(name)), name)
        Next
        Assert.False(File.Exists(EnvFile("info.lok")))
        ' Reopening the list shows E still halted, so the change was kept when the form closed.
        Open(Sub(f) Assert.Equal(Color.NavajoWhite, Row(f, "E").BackColor))
    End Sub

End Class

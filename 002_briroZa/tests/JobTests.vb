''' <summary>The console's jobs, driven through Form5 as the program starts it.</summary>
Public Class JobTests
    Private Shared Function SavedPass() As String
        Dim k As RegistryKey = Registry.LocalMachine.OpenSubKey(KEY)
        Return If(k Is Nothing, "", CStr(k.GetValue("ProductKey")))
    End Function

    <Fact>
    Public Sub Start_AsksPassword_EndsAfterThreeWrong_AndHoldsEditLock()
        Dim env As String = NewShare()
        ' Removing ProductKey makes the next start a first start, where the password typed into
        ' Form0 becomes the stored one.
        Using k As RegistryKey = Registry.LocalMachine.CreateSubKey(KEY)
            k.DeleteValue("ProductKey", False)
        End Using

        ' First start: the new password is stored salted, "salt:hash", not as its MD5.
        Dim f As Form5 = Start("first")
        ' A salted "salt:hash" value splits into exactly two parts on the colon, while a bare MD5
        ' gives one.
        Assert.Equal(2, SavedPass().Split(":"c).Length)
        Assert.False(f.IsDisposed)
        ' While Form5 is open, the share's edit.inf holds this computer's name on its first line,
        ' and closing the form removes the file.
        Assert.Equal(Environment.MachineName, File.ReadAllLines(env & "edit.inf")(0))
        f.Close()
        Assert.False(File.Exists(env & "edit.inf"))

        ' A later start asks for it; one wrong try may be followed by the right one.
        f = Start("wrong", "first")
        Assert.False(f.IsDisposed)
        f.Close()
        ' Three wrong tries end the program.
        f = Start("a", "b", "c")
        ' After three wrong answers the form is already disposed by the time Open returns from its
        ' DoEvents.
        Assert.True(f.IsDisposed)

        ' Another computer holds the edit lock: told so, and the program ends leaving its lock.
        File.WriteAllText(env & "edit.inf", "OTHERPC" & vbCrLf)
        Password("first")
        ' The FormMsg about the lock is answered by Ok, which records its text in Messages for the
        ' check below.
        Answer(Of FormMsg)(AddressOf Ok)
        f = Open()
        ' Done fails if any queued answer found no dialog, so it also proves that Form0 and
        ' FormMsg were both shown.
        Done()
        Assert.True(f.IsDisposed)
        Assert.Contains("管理機能は OTHERPC で使用中です。", Messages(0))
        ' Ending the program leaves the other computer's lock untouched.
        Assert.Equal("OTHERPC", File.ReadAllLines(env & "edit.inf")(0))
    End Sub

    <Fact>
    Public Sub ChangePassword()
        NewShare()
        ' The MD5 that was stored before is taken once and stored anew.
        Dim f As Form5 = StartWith("old")
        Dim strSaved As String = SavedPass()
        Assert.Equal(2, strSaved.Split(":"c).Length)
        Dim strLabel As String = ""
        ' Form0 also serves as the new-password prompt, and its label is kept to tell it apart
        ' from the start-up prompt.
        Answer(Of Form0)(Sub(d)
                             strLabel = d.Label1.Text
                             d.TextBox1.Text = "new"
                             d.ButtonOK.PerformClick()
                         End Sub)
        f.パスワード変更PToolStripMenuItem.PerformClick()
        Done()
        f.Close()
        Assert.Equal("新しいパスワード：", strLabel)
        ' The stored value changes, and the next start with "new" keeps Form5 open, so the new
        ' hash matches the new password.
        Assert.NotEqual(strSaved, SavedPass())
        f = Start("new")
        Assert.False(f.IsDisposed)
        f.Close()
    End Sub

    <Fact>
    Public Sub Settings_ReferenceServersNotRead_OrNotSaved_AreToldAndKeptOpen()
        NewShare()
        Dim f As Form5 = StartWith("pw")
        AddLocation("R", "s1")
        ' Runs SQL on the console's own reference connection g_cnRef, to break the LocationData
        ' table from outside the dialog.
        Dim ref As Func(Of String, ADODB.Recordset) = Function(sql) NewCommand(g_cnRef, sql).Execute()
        ' The table cannot be read: the dialog still opens, with no rows.
        ref("ALTER TABLE LocationData RENAME TO Moved")
        ' Starting from -1 keeps an unanswered dialog from passing as zero rows.
        Dim iRows As Integer = -1
        Answer(Of Form3)(Sub(d)
                             iRows = d.ListView1.Items.Count
                             d.ButtonCancel.PerformClick()
                         End Sub)
        f.環境設定EToolStripMenuItem.PerformClick()
        Done()
        Assert.Equal(0, iRows)

        ' Replacing s1 by s2: the delete, then the insert, fails; each is told, and the dialog stays
        ' open to save again.
        ref("ALTER TABLE Moved RENAME TO LocationData")
        ' A trigger that aborts every DELETE makes removing the s1 row fail on the first save.
        ref("CREATE TRIGGER Locked BEFORE DELETE ON LocationData BEGIN SELECT RAISE(ABORT, 'locked'); END")
        Dim saved As New List(Of String)
        ' Each save clicks OK, then records the dialog result and the servers on disk, read
        ' through a separate connection by Query.
        Dim Save As Action(Of Form3) = Sub(d)
                                           d.ButtonOK.PerformClick()
                                           saved.Add(d.DialogResult.ToString() & " " & String.Join(",", Query(g_RefDBFile, "SELECT [Server] From LocationData Order By [Num]")))
                                       End Sub
        Answer(Of Form3)(Sub(d)
                             d.追加AToolStripMenuItem1.PerformClick()
                             d.ListView1.Items(0).Selected = True
                             d.削除DToolStripMenuItem1.PerformClick()
                             Save(d)
                             ref("DROP TRIGGER Locked")
                             ' This trigger blocks only the insert of s2, so on this save the old
                             ' row is deleted but the new one is not written.
                             ref("CREATE TRIGGER Locked BEFORE INSERT ON LocationData WHEN NEW.[Server] = 's2' BEGIN SELECT RAISE(ABORT, 'locked'); END")
                             Save(d)
                             ref("DROP TRIGGER Locked")
                             Save(d)
                         End Sub)
        ' Queued after the Form3 answer, but used while 追加 inside it shows Form9, because the
        ' timer keeps ticking in that modal loop.
        Answer(Of Form9)(Sub(d)
                             d.TxtLocation.Text = "R"
                             d.TxtHost.Text = "s2"
                             d.ButtonOK.PerformClick()
                         End Sub)
        ' Two FormMsg answers, one for each failed save, while the third save shows none.
        Answer(Of FormMsg)(AddressOf Ok)
        Answer(Of FormMsg)(AddressOf Ok)
        f.環境設定EToolStripMenuItem.PerformClick()
        Done()
        f.Close()
        ' AddLocation stored the server as "tmp": the failed delete keeps it (None tmp), the
        ' failed insert leaves the table empty (None), and the last save writes s2 and closes (OK
        ' s2).
        Assert.Equal({"None tmp", "None ", "OK s2"}, saved.ToArray())
        Assert.Equal({"参照サーバーを保存できません。", "参照サーバーを保存できません。"}, Messages.ToArray())
    End Sub

    <Fact>
    Public Sub Settings_SavesServerHoldGroupAndReferenceServers()
        Dim env As String = NewShare()
        ' With the server blanked and the share reset to the default, the saved values can only
        ' come from the dialog.
        g_ServerName = ""
        g_ShareName = DEFAULT_SHARNAME
        Dim f As Form5 = StartWith("pw")
        Dim bStayed As Boolean = False
        Dim iRows As Integer = -1
        Answer(Of Form3)(Sub(d)
                             d.TxtHost.Text = "tmp"
                             d.TxtShare.Text = Share
                             d.TxtLocation.Text = "G1"
                             ' OK with a hold of 401 leaves the dialog visible (bStayed), and the
                             ' hold is then set to 30 for the final save.
                             d.TxtHold.Text = "401"
                             d.ButtonOK.PerformClick()
                             bStayed = d.Visible
                             d.TxtHold.Text = "30"
                             ' Each 追加 opens Form9, answered by the loop below in queue order,
                             ' which gives the rows s1, s2 and s3.
                             For Each s As String In {"s1", "s2", "s3"}
                                 d.追加AToolStripMenuItem1.PerformClick()
                             Next
                         End Sub)
        For Each s As String In {"s1", "s2", "s3"}
            Answer(Of Form9)(Sub(d)
                                 d.TxtLocation.Text = "R"
                                 d.TxtHost.Text = s
                                 d.ButtonOK.PerformClick()
                             End Sub)
        Next
        ' Edit row 1 to the pair of row 0: refused; then to a new server.
        Answer(Of Form3)(Sub(d)
                             d.ListView1.Items(1).Selected = True
                             d.編集EToolStripMenuItem1.PerformClick()
                         End Sub)
        Answer(Of Form9)(Sub(d)
                             ' "S1" differs from row 0's host only in case, and the refusal's
                             ' FormMsg is answered below while Form9 stays open for s4.
                             d.TxtHost.Text = "S1"
                             d.ButtonOK.PerformClick()
                             d.TxtHost.Text = "s4"
                             d.ButtonOK.PerformClick()
                         End Sub)
        Answer(Of FormMsg)(AddressOf Ok)
        ' Delete row 2, move row 1 up, check it, and save.
        Answer(Of Form3)(Sub(d)
                             ' Row 1 is still selected from the edit, so it is cleared to make the
                             ' delete take only row 2.
                             d.ListView1.Items(1).Selected = False
                             d.ListView1.Items(2).Selected = True
                             d.削除DToolStripMenuItem1.PerformClick()
                             d.ListView1.Items(1).Selected = True
                             ' Up moves s4 above s1, and checking row 0 marks s4 as selected.
                             d.ButtonUp.PerformClick()
                             d.ListView1.Items(0).Checked = True
                             iRows = d.ListView1.Items.Count
                             d.ButtonOK.PerformClick()
                         End Sub)
        f.環境設定EToolStripMenuItem.PerformClick()
        Done()
        Assert.True(bStayed)
        Assert.Equal(2, iRows)
        Assert.Single(Messages)
        ' ServerName and ShareName go to the installation's Setting.ini under g_EnvPath, while
        ' DataHold and Group go to the share's.
        Assert.Equal("tmp", Ini(g_EnvPath & "\Setting.ini", "Info", "ServerName"))
        Assert.Equal(Share, Ini(g_EnvPath & "\Setting.ini", "Info", "ShareName"))
        Assert.Equal("30", Ini(env & "Setting.ini", "Info", "DataHold"))
        Assert.Equal("G1", Ini(env & "Setting.ini", "System", "Group"))
        ' The settings are read again, and the edit lock taken on the new share.
        Assert.Equal(30, g_iHold)
        Assert.Equal(Environment.MachineName, File.ReadAllLines(env & "edit.inf")(0))

        Dim rs As New ADODB.Recordset
        ' Read on the live g_cnRef before the form is closed.
        rs.Open("SELECT [Name],[Server],[Share],[Select] From LocationData Order By [Num]", g_cnRef, ADODB.CursorTypeEnum.adOpenStatic)
        Dim rows As New List(Of String)
        Do Until rs.EOF
            rows.Add(String.Format("{0},{1},{2},{3}", rs.Fields(0).Value, rs.Fields(1).Value, rs.Fields(2).Value, rs.Fields(3).Value))
            rs.MoveNext()
        Loop
        rs.Close()
        f.Close()
        ' s3 was deleted, s4 moved first and checked, and s1 left unchecked, in [Num] order.
        Assert.Equal({"R,s4,wbWorkSS$,True", "R,s1,wbWorkSS$,False"}, rows.ToArray())
    End Sub

    <Fact>
    Public Sub AdministratorSavedInSettings_AndShownAgain()
        NewShare()
        Dim f As Form5 = StartWith("pw")
        Dim bSave As Boolean = False
        Answer(Of FormE)(Sub(d)
                             d.TextBox1.Text = "admin"
                             d.TextBox2.Text = "secret"
                             d.Button1.PerformClick()
                             ' Read after Button1, to show that Button2 can be used at that point.
                             bSave = d.Button2.Enabled
                             d.Button2.PerformClick()
                         End Sub)
        f.管理者権限AToolStripMenuItem.PerformClick()
        Done()
        f.Close()
        Assert.True(bSave)
        Dim st = briroZa.My.MySettings.Default
        ' Save and then Reload, so the values come from what was written rather than from memory.
        st.Save()
        st.Reload()
        Assert.Equal("admin", st.Setting1)
        ' The password is kept protected for this user, not as plain text.
        Assert.NotEqual("secret", st.Setting2)
        ' Setting2 is Base64 of the password's UTF-8 bytes protected with DPAPI for the current
        ' user, with no extra entropy.
        Assert.Equal("secret", Text.Encoding.UTF8.GetString(Security.Cryptography.ProtectedData.Unprotect(Convert.FromBase64String(st.Setting2), Nothing, Security.Cryptography.DataProtectionScope.CurrentUser)))

        ' The next start reads them into g_strUser and g_strPass, which FormE shows.
        g_strUser = st.Setting1
        g_strPass = "secret"
        Dim strUser As String = ""
        f = StartWith("pw")
        Answer(Of FormE)(Sub(d)
                             strUser = d.TextBox1.Text
                             d.Button3.PerformClick()
                         End Sub)
        f.管理者権限AToolStripMenuItem.PerformClick()
        Done()
        f.Close()
        Assert.Equal("admin", strUser)
    End Sub
End Class

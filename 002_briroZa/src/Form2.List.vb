Partial Public Class Form2
    Inherits System.Windows.Forms.Form

    ' 追加時の管理番号（Form4 の m_strNumPrefix + m_iLastNum）
    Private m_strNumPrefix As String = ""
    ''' <summary>
    ''' Both numbering fields live only as long as this form. 追加 hands them to Form4 and takes them
    ''' back after OK, so the next add continues from the number the last one used.
    ''' </summary>
    Private m_iLastNum As Integer = 0
    ' 参照: 切替先の場所
    Friend m_RefMenu As ContextMenuStrip = Nothing

#Region "場所の読込・保存"
    Private Sub Form2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        g_Log.Print(LL_INFO, "Form2_Load -------------------------------------------")
        ' When GetLocationCount returns 0 there is nothing to switch to, so the 参照 menu stays
        ' disabled.
        If GetLocationCount() = 0 Then
            参照OToolStripMenuItem.Enabled = False
        End If
        ' If the form's own location cannot be opened, the form closes at once. FormClosed then
        ' runs CloseLocation, which saves only when m_cn is set.
        If Not OpenLocation(MY_GROUP, g_ServerName, g_ShareName) Then
            Me.Close()
        End If
    End Sub

    Private Sub Form2_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' The location's changes go back through SaveInfoDB before the form is gone.
        CloseLocation()
        g_Log.Print(LL_INFO, "------------------------------------------- Form2_FormClosed")
    End Sub

    ''' <summary>
    ''' Opens the location's Info5.dat through LoadInfoDB and lists its memories.
    ''' </summary>
    Private Function OpenLocation(ByVal strGroup As String, ByVal strServer As String, ByVal strShare As String) As Boolean
        ' On failure this returns before any member is touched, so m_SelectDB, m_NowGroup and both
        ' change flags still describe the previously open location.
        If Not LoadInfoDB(strServer, strShare, "", m_cn) Then Return False
        ' Server and share must be set before DispUSBData runs below. Its call to updateHomeVer,
        ' and UpdateChangeUserData later, build the \\server\share\Env paths from them.
        m_SelectDB.m_strServer = strServer
        m_SelectDB.m_strShare = strShare
        m_SelectDB.m_strDBPath = String.Format("{0}\Data\{1}", g_DataPath, INFO_DB)
        m_NowGroup = strGroup
        ' A newly opened location starts unchanged. CloseLocation passes the Or of both flags to
        ' SaveInfoDB.
        m_bChangeDB = False
        m_bChangeLetUSB = False
        LblMsg.Text = String.Format("{0}  (\\{1}\{2})", strGroup, strServer, strShare)
        DispUSBData()
        Return True
    End Function

    Private Sub CloseLocation()
        If IsNothing(m_cn) Then Exit Sub
        ' The last argument is True when any edit, import, PCs update or log write set a flag
        ' after OpenLocation.
        SaveInfoDB(m_SelectDB.m_strServer, m_SelectDB.m_strShare, m_cn, m_bChangeDB Or m_bChangeLetUSB)
    End Sub

    Private Sub 参照OToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 参照OToolStripMenuItem.Click
        ' Each item of the built menu carries a Tag that RefLocation_Click reads as group, server
        ' and share.
        m_RefMenu = NewLocationMenu(m_NowGroup, AddressOf RefLocation_Click)
        m_RefMenu.Show(Me, New Point(12, MenuStrip1.Bottom))
    End Sub

    Private Sub RefLocation_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Tag must be a String array holding group, server and share in the order OpenLocation
        ' takes them.
        Dim s() As String = CType(sender, ToolStripItem).Tag
        Dim old() As String = {m_NowGroup, m_SelectDB.m_strServer, m_SelectDB.m_strShare}
        ' Closing first hands the current location and its change flags to SaveInfoDB before
        ' another one is opened.
        CloseLocation()
        ' The location that cannot be opened leaves the list on the one it came from.
        If Not OpenLocation(s(0), s(1), s(2)) Then
            ' The result of this reopen is ignored. If it also fails, the list keeps the rows it
            ' showed before, because DispUSBData is never reached.
            OpenLocation(old(0), old(1), old(2))
        End If
    End Sub

    Private Sub 閉じるCToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 閉じるCToolStripMenuItem.Click
        Me.Close()
    End Sub
#End Region

#Region "一覧"
    ''' <summary>
    ''' Fills the list from USBData in the Ix_ order. Each row gets the colour of its state, the
    ''' colours FileSave reads back, and only the states checked under 表示 are shown.
    ''' </summary>
    Private Sub DispUSBData()
        ' The five counters are indexed by state 0 to 4, in the same order as the filter and
        ' colors arrays.
        Dim nCount(4) As Integer
        Dim nAll As Integer = 0
        Dim filter() As ToolStripMenuItem = {使用禁止ToolStripMenuItem, 使用停止ToolStripMenuItem, 使用中ToolStripMenuItem, 使用期間外ToolStripMenuItem, 管理者保管ToolStripMenuItem}
        ' State 4 uses the list's own background, so a 管理者保管 row looks unpainted.
        Dim colors() As Color = {INVALID_COLOR, HALT_COLOR, USED_COLOR, STOP_COLOR, ListViewUSB.BackColor}
        Dim rs As New ADODB.Recordset
        ' Order By [Num] gives the first order. A column click later replaces it with a sorter.
        Dim strSQL As String = "SELECT [ID],[Purchase],[Maker],[Mode],[Num],[Type],[User],[Func],[LogonUser],[LogonDom],[PCs],[Invalid],[Note],[LastDate],[UseDateS],[UseDateE],[Halt] From USBData Order By [Num]"

        ListViewUSB.BeginUpdate()
        ' The sorter is removed before filling, so the rows keep the query's Num order instead of
        ' being sorted as each one is added.
        ListViewUSB.ListViewItemSorter = Nothing
        ListViewUSB.Items.Clear()
        ' Clearing the items drops the selection. The index is reset so that SetEditMenu at the
        ' end disables the edit items.
        m_iSelectItem = -1
        Try
            rs.Open(strSQL, m_cn, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockUnspecified)
            Do Until rs.EOF
                ' v is sized by Ix_Home, so Ix_Home must be the highest column index. Each Ix_
                ' constant picks its slot regardless of the field order in the SELECT.
                Dim v(Ix_Home) As String
                v(Ix_ID) = getDBValue(rs.Fields(0).Value)
                v(Ix_Purchase) = DateText(rs.Fields(1).Value, "yyyy/MM/dd")
                v(Ix_Maker) = getDBValue(rs.Fields(2).Value)
                v(Ix_Mode) = getDBValue(rs.Fields(3).Value)
                v(Ix_SN) = getDBValue(rs.Fields(4).Value)
                ' A NULL Type or Func is turned into 0 before it becomes text.
                v(Ix_Type) = TypeToString(IIf(IsDBNull(rs.Fields(5).Value), 0, rs.Fields(5).Value))
                v(Ix_User) = getDBValue(rs.Fields(6).Value)
                v(Ix_Function) = FunctionToString(IIf(IsDBNull(rs.Fields(7).Value), 0, rs.Fields(7).Value))
                v(Ix_Logon) = MakeLogonUser(getDBValue(rs.Fields(8).Value), getDBValue(rs.Fields(9).Value))
                v(Ix_PC) = getDBValue(rs.Fields(10).Value)
                v(Ix_Invalid) = DateText(rs.Fields(11).Value, "yyyy/MM/dd")
                v(Ix_Note) = getDBValue(rs.Fields(12).Value)
                v(Ix_Date) = DateText(rs.Fields(13).Value, "yyyy/MM/dd HH:mm:ss")
                v(Ix_DateS) = DateText(rs.Fields(14).Value, "yyyy/MM/dd HH:mm:ss")
                v(Ix_DateE) = DateText(rs.Fields(15).Value, "yyyy/MM/dd HH:mm:ss")
                ' A NULL Halt counts as not halted. AndAlso keeps CBool from being given a DBNull.
                Dim bHalt As Boolean = Not IsDBNull(rs.Fields(16).Value) AndAlso CBool(rs.Fields(16).Value)
                v(Ix_Halt) = IIf(bHalt, "停止", "")
                ' Home is filled later by updateHomeVer from Setting5.dat.
                v(Ix_Home) = ""
                ' Moving on here is safe because the state below uses only v and bHalt.
                rs.MoveNext()

                ' 0 使用禁止, 1 使用停止, 2 使用中, 3 使用期間外, 4 管理者保管
                Dim iState As Integer = 4
                ' The checks run in priority order. A row with both an Invalid date and Halt set
                ' counts as 0 (使用禁止), and a row with no user is 4 whatever its dates.
                If v(Ix_Invalid) <> "" Then
                    iState = 0
                ElseIf bHalt Then
                    iState = 1
                ElseIf v(Ix_User) <> "" Then
                    ' The period is read back from the text DateText produced. Empty ends fall
                    ' back to the global defaults.
                    Dim dtS As Date = IIf(v(Ix_DateS) = "", g_dtUSBStart, v(Ix_DateS))
                    Dim dtE As Date = IIf(v(Ix_DateE) = "", g_dtUSBEnd, v(Ix_DateE))
                    ' Both ends are inclusive, so a row whose end equals Now exactly is still 2
                    ' (使用中). Past the end, or before the start, it is 3.
                    iState = IIf(dtS <= Now And Now <= dtE, 2, 3)
                End If
                ' The counts cover every row read, including rows the 表示 filter hides, so the
                ' status bar totals do not depend on what is shown.
                nAll += 1
                nCount(iState) += 1
                If filter(iState).Checked Then
                    Dim item As New ListViewItem(v)
                    item.BackColor = colors(iState)
                    ListViewUSB.Items.Add(item)
                End If
            Loop
            ' On an error, the rows added so far stay in the list and the counts cover only the
            ' rows read before it.
            rs.Close()
        Catch ex As Exception
            g_Log.Print(LL_ERR, " *Form2::DispUSBData() [{0}] {1}", strSQL, ex.Message)
        End Try
        ' This runs after the items exist and before EndUpdate, because it writes into their Home
        ' cells.
        updateHomeVer()
        ListViewUSB.EndUpdate()

        ToolStripStatusLabel1.Text = String.Format("全 {0} 件", nAll)
        ToolStripStatusLabel2.Text = String.Format("使用中 {0} 件", nCount(2))
        ToolStripStatusLabel3.Text = String.Format("使用期間外 {0} 件", nCount(3))
        ToolStripStatusLabel4.Text = String.Format("使用停止 {0} 件", nCount(1))
        ToolStripStatusLabel5.Text = String.Format("使用禁止 {0} 件", nCount(0))
        ToolStripStatusLabel6.Text = String.Format("管理者保管 {0} 件", nCount(4))
        ' This runs last, after the selection was reset and every item was recreated unchecked.
        SetEditMenu()
    End Sub

    Private Function DateText(ByVal data As Object, ByVal strFormat As String) As String
        If IsDBNull(data) OrElse IsNothing(data) Then Return ""
        ' CDate raises for a value that is not a date. For DispUSBData, that lands in its catch.
        Return CDate(data).ToString(strFormat)
    End Function

    Private Sub ListViewUSB_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles ListViewUSB.ColumnClick
        ' Each click installs a new comparer for the clicked column. The next DispUSBData removes
        ' it again.
        ListViewUSB.ListViewItemSorter = New ListViewItemComparer(e.Column)
        ListViewUSB.Sort()
    End Sub

    ''' <summary>
    ''' Example: with one item checked and that same item being unchecked, n = 1 + 0 - 1 = 0, so
    ''' both menu items are disabled.
    ''' </summary>
    Private Sub ListViewUSB_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles ListViewUSB.ItemCheck
        ' The check changes after this event, so the count is taken from the new value.
        Dim n As Integer = ListViewUSB.CheckedItems.Count + IIf(e.NewValue = CheckState.Checked, 1, 0) - IIf(e.CurrentValue = CheckState.Checked, 1, 0)
        ファイル書出ToolStripMenuItem.Enabled = (n > 0)
        エクスポートToolStripMenuItem.Enabled = (n > 0)
    End Sub

    Private Sub ListViewUSB_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewUSB.SelectedIndexChanged
        If ListViewUSB.SelectedItems.Count > 0 Then
            ' This is an index into the list's current order, and SelText reads it back. After a
            ' sort or a reload it refers to whatever row now sits there.
            m_iSelectItem = ListViewUSB.SelectedItems(0).Index
        Else
            m_iSelectItem = -1
        End If
        SetEditMenu()
    End Sub

    ''' <summary>
    ''' Enables the edit items for the selected memory: 使用者 and 使用停止 need one that is not
    ''' invalid, 使用再開 a halted one, and 無効 lifts the invalidation of an invalid one.
    ''' </summary>
    Private Sub SetEditMenu()
        ' The invalid and halted flags come from the displayed cell text, so they reflect the list
        ' as last loaded.
        Dim bSel As Boolean = (m_iSelectItem >= 0)
        Dim bInvalid As Boolean = bSel AndAlso SelText(Ix_Invalid) <> ""
        Dim bHalt As Boolean = bSel AndAlso SelText(Ix_Halt) <> ""
        ' Edit, 無効 and 削除 on both menus need only a selection.
        For Each item As ToolStripMenuItem In New ToolStripMenuItem() {編集EToolStripMenuItem, 編集EToolStripMenuItem2, 無効ToolStripMenuItem, 無効IToolStripMenuItem, 削除ToolStripMenuItem, 削除ToolStripMenuItem1}
            item.Enabled = bSel
        Next
        使用者ToolStripMenuItem.Enabled = bSel And Not bInvalid
        使用停止SToolStripMenuItem.Enabled = bSel And Not bInvalid And Not bHalt
        使用停止SToolStripMenuItem1.Enabled = 使用停止SToolStripMenuItem.Enabled
        使用再開GToolStripMenuItem.Enabled = bHalt
        使用再開GToolStripMenuItem1.Enabled = bHalt
        無効ToolStripMenuItem.Text = IIf(bInvalid, "無効解除(&I)...", "無効(&I)...")
        無効IToolStripMenuItem.Text = 無効ToolStripMenuItem.Text
        ' Outside ItemCheck, CheckedItems.Count is already current, so no adjustment is needed
        ' here.
        Dim bAny As Boolean = ListViewUSB.CheckedItems.Count > 0
        ファイル書出ToolStripMenuItem.Enabled = bAny
        エクスポートToolStripMenuItem.Enabled = bAny
    End Sub

    Private Function SelText(ByVal ix As Integer) As String
        ' Only valid while m_iSelectItem is 0 or more. Every caller checks this first.
        Return ListViewUSB.Items(m_iSelectItem).SubItems(ix).Text
    End Function

    Private Sub 編集EToolStripMenuItem1_DropDownOpened(ByVal sender As Object, ByVal e As System.EventArgs) Handles 編集EToolStripMenuItem1.DropDownOpened
        ' The menu state is refreshed each time the drop-down opens.
        SetEditMenu()
    End Sub

    ''' <summary>
    ''' The label follows 変更履歴ToolStripMenuItem_Click, which passes the selected ID or an empty one.
    ''' </summary>
    Private Sub 表示VToolStripMenuItem_DropDownOpened(ByVal sender As Object, ByVal e As System.EventArgs) Handles 表示VToolStripMenuItem.DropDownOpened
        変更履歴ToolStripMenuItem.Text = IIf(m_iSelectItem >= 0, "変更履歴(&H)...", "すべての変更履歴(&H)...")
    End Sub

    Private Sub 表示_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 使用中ToolStripMenuItem.Click, 使用期間外ToolStripMenuItem.Click, 使用停止ToolStripMenuItem.Click, 使用禁止ToolStripMenuItem.Click, 管理者保管ToolStripMenuItem.Click, 最新の情報に更新ToolStripMenuItem.Click
        ' Each click reloads the whole list from the database, so item checks and the selection
        ' are lost.
        DispUSBData()
    End Sub

    Private Sub 選択ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 選択ToolStripMenuItem.Click, 解除ToolStripMenuItem.Click
        ' One handler serves both items, and the sender decides whether to check or uncheck.
        Dim bCheck As Boolean = (sender Is 選択ToolStripMenuItem)
        For Each item As ListViewItem In ListViewUSB.Items
            ' Each change raises ItemCheck, which keeps the export menus in step.
            item.Checked = bCheck
        Next
    End Sub

    Private Sub 変更履歴ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 変更履歴ToolStripMenuItem.Click
        Dim f As New FormC
        ' The dialog works on this form's open connection rather than opening its own.
        f.m_cn = m_cn
        f.m_strID = If(m_iSelectItem >= 0, SelText(Ix_ID), "")
        f.ShowDialog(Me)
    End Sub

    Private Sub ファイル書出ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ファイル書出ToolStripMenuItem.Click
        FileSave()
    End Sub

    Private Sub エクスポートToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles エクスポートToolStripMenuItem.Click
        ExportData()
    End Sub

    Private Sub インポートToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles インポートToolStripMenuItem.Click
        ImportData()
    End Sub

    ''' <summary>
    ''' Form4 calls this before it keeps a logon user: False when another memory already has the
    ''' same logon user and domain (compared without case).
    ''' </summary>
    Public Function CheckLogonUser(ByVal strUser As String, ByVal strDomain As String, ByVal strID As String) As Boolean
        ' The check runs against the currently open location's connection.
        Return Module2.CheckLogonUser(m_cn, strUser, strDomain, strID)
    End Function
#End Region

#Region "編集"
    Private Sub 追加ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 追加ToolStripMenuItem.Click, 追加ToolStripMenuItem1.Click
        ' GetUSBDataCount returns -1 when its query fails. That is below any positive limit, so
        ' the dialog still opens then.
        If GetUSBDataCount() >= g_iMAX_USB Then
            wbMessageBox("管理可能なUSBメモリの上限に達しました。", g_APPName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        Dim f As New Form4
        f.m_iMode = 0
        f.m_OyaForm2 = Me
        f.m_cn = m_cn
        ' The new ID is a GUID as 32 hexadecimal digits without hyphens, in upper case to match
        ' the ToUpper that updateHomeVer and UpdateChangeUserData apply before hashing.
        f.m_strID = Guid.NewGuid().ToString("N").ToUpper
        f.m_iFunction = 1
        f.m_strNumPrefix = m_strNumPrefix
        f.m_iLastNum = m_iLastNum
        If f.ShowDialog(Me) <> Windows.Forms.DialogResult.OK Then Exit Sub
        m_iLastNum = f.m_iLastNum
        ' Trailing digits are stripped to keep the prefix. For example, "USB0123" leaves "USB",
        ' and an all-digit number leaves an empty prefix.
        m_strNumPrefix = f.m_strNum.TrimEnd("0123456789".ToCharArray)

        ' The 11 ? markers take the arguments in order. User is fixed to an empty string, PCs to 0
        ' and Halt to False.
        If DB_Execute("INSERT INTO USBData([ID],[Purchase],[Maker],[Mode],[Num],[Type],[User],[PCs],[Halt],[LastDate],[Func],[UseDateS],[UseDateE]) VALUES (?,?,?,?,?,?,'',0,?,?,?,?,?)",
                      f.m_strID, CDate(f.m_strPurchase), f.m_strMaker, f.m_strModel, f.m_strNum, f.m_iType, False, Now,
                      f.m_iFunction, CDate(f.m_strUseDateS), CDate(f.m_strUseDateE)) Then
            ' The log row is written only after a successful insert, because DB_Log copies the
            ' stored row.
            DB_Log(0, f.m_strID)
        End If
        ' The list is reloaded whether or not the insert worked.
        DispUSBData()
    End Sub

    Private Sub 編集EToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 編集EToolStripMenuItem.Click, 編集EToolStripMenuItem2.Click
        If m_iSelectItem < 0 Then Exit Sub
        ' An invalid memory is only shown.
        Dim f As Form4 = NewForm4(IIf(SelText(Ix_Invalid) = "", 1, 2))
        ' Only OK from a dialog still in mode 1 writes. A display-only dialog closed with OK
        ' changes nothing.
        If f.ShowDialog(Me) <> Windows.Forms.DialogResult.OK OrElse f.m_iMode <> 1 Then Exit Sub
        ' The 12 markers follow the SET order, and the ID comes last for the WHERE. LastDate is
        ' stamped with Now.
        If DB_Execute("UPDATE USBData SET [Purchase]=?,[Maker]=?,[Mode]=?,[Num]=?,[Type]=?,[UseDateS]=?,[UseDateE]=?,[Func]=?,[LogonUser]=?,[LogonDom]=?,[LastDate]=? WHERE [ID]=?",
                      CDate(f.m_strPurchase), f.m_strMaker, f.m_strModel, f.m_strNum, f.m_iType, CDate(f.m_strUseDateS), CDate(f.m_strUseDateE),
                      f.m_iFunction, f.m_strLogonUser, f.m_strLogonDom, Now, f.m_strID) Then
            DB_Log(1, f.m_strID)
        End If
        DispUSBData()
    End Sub

    Private Sub 使用者ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 使用者ToolStripMenuItem.Click
        If m_iSelectItem < 0 Then Exit Sub
        ' Mode 4 is the user-change dialog, and its result updates only the user and period
        ' columns.
        Dim f As Form4 = NewForm4(4)
        If f.ShowDialog(Me) <> Windows.Forms.DialogResult.OK Then Exit Sub
        If DB_Execute("UPDATE USBData SET [User]=?,[UseDateS]=?,[UseDateE]=?,[Func]=?,[LogonUser]=?,[LogonDom]=?,[LastDate]=? WHERE [ID]=?",
                      f.m_strUser, CDate(f.m_strUseDateS), CDate(f.m_strUseDateE), f.m_iFunction, f.m_strLogonUser, f.m_strLogonDom, Now, f.m_strID) Then
            DB_Log(2, f.m_strID)
            ' Setting6.dat is touched only after the database update succeeded. Empty dates are
            ' replaced with the defaults inside UpdateChangeUserData.
            UpdateChangeUserData(f.m_strID, f.m_strUseDateS, f.m_strUseDateE)
        End If
        DispUSBData()
    End Sub

    Private Sub 無効IToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 無効IToolStripMenuItem.Click, 無効ToolStripMenuItem.Click
        If m_iSelectItem < 0 Then Exit Sub
        ' A valid memory is invalidated (mode 3), an invalid one is lifted again (mode 5).
        Dim bInvalid As Boolean = (SelText(Ix_Invalid) <> "")
        Dim f As Form4 = NewForm4(IIf(bInvalid, 5, 3))
        ' When lifting, the dialog starts with an empty invalid date.
        If bInvalid Then f.m_strInvalid = ""
        If f.ShowDialog(Me) <> Windows.Forms.DialogResult.OK Then Exit Sub
        If bInvalid Then
            ' Setting Invalid to Null empties the Invalid cell on reload, so the row leaves state
            ' 0.
            If DB_Execute("UPDATE USBData SET [Invalid]=Null,[Note]=?,[LastDate]=? WHERE [ID]=?", f.m_strNote, Now, f.m_strID) Then
                DB_Log(8, f.m_strID)
            End If
        Else
            ' Log code 4 marks an invalidation, and 8 below marks lifting it.
            If DB_Execute("UPDATE USBData SET [Invalid]=?,[Note]=?,[LastDate]=? WHERE [ID]=?", CDate(f.m_strInvalid), f.m_strNote, Now, f.m_strID) Then
                DB_Log(4, f.m_strID)
            End If
        End If
        DispUSBData()
    End Sub

    Private Sub 使用停止SToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 使用停止SToolStripMenuItem.Click, 使用停止SToolStripMenuItem1.Click
        If m_iSelectItem < 0 Then Exit Sub
        ' SetHalt writes log code 6 here and 7 for 使用再開.
        SetHalt(SelText(Ix_ID), True)
        DispUSBData()
    End Sub

    Private Sub 使用再開GToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 使用再開GToolStripMenuItem.Click, 使用再開GToolStripMenuItem1.Click
        If m_iSelectItem < 0 Then Exit Sub
        SetHalt(SelText(Ix_ID), False)
        DispUSBData()
    End Sub

    Private Sub すべて使用停止AToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles すべて使用停止AToolStripMenuItem.Click, すべて使用再開BToolStripMenuItem.Click
        Dim bHalt As Boolean = (sender Is すべて使用停止AToolStripMenuItem)
        Dim ids As New List(Of String)
        Dim rs As New ADODB.Recordset
        Dim strSQL As String = "SELECT [ID],[Halt] From USBData"
        Try
            rs.Open(strSQL, m_cn, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockUnspecified)
            Do Until rs.EOF
                ' Only rows whose halt state differs from the target are collected, so rows
                ' already in that state get no update and no log row. A NULL Halt counts as not
                ' halted.
                If (Not IsDBNull(rs.Fields(1).Value) AndAlso CBool(rs.Fields(1).Value)) <> bHalt Then ids.Add(rs.Fields(0).Value)
                rs.MoveNext()
            Loop
            rs.Close()
        Catch ex As Exception
            g_Log.Print(LL_ERR, " *Form2::すべて() [{0}] {1}", strSQL, ex.Message)
        End Try
        ' Updates run after the recordset is read. If the read failed part way, only the IDs read
        ' before the error are changed.
        For Each strID As String In ids
            SetHalt(strID, bHalt)
        Next
        DispUSBData()
    End Sub

    Private Sub 削除ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 削除ToolStripMenuItem.Click, 削除ToolStripMenuItem1.Click
        If m_iSelectItem < 0 Then Exit Sub
        Dim strID As String = SelText(Ix_ID)
        ' The log row copies the memory, so it is written before the memory goes.
        DB_Log(9, strID)
        ' The result is ignored. The reload shows whether the row is gone.
        DB_Execute("DELETE FROM USBData WHERE [ID]=?", strID)
        DispUSBData()
    End Sub

    ''' <summary>
    ''' A Form4 filled from the selected row.
    ''' </summary>
    Private Function NewForm4(ByVal iMode As Integer) As Form4
        ' Fields are copied from the displayed cell text, so dates arrive in the list's formats,
        ' and the callers turn them back into dates with CDate.
        Dim f As New Form4
        f.m_iMode = iMode
        f.m_OyaForm2 = Me
        f.m_strPurchase = SelText(Ix_Purchase)
        f.m_strID = SelText(Ix_ID)
        f.m_strMaker = SelText(Ix_Maker)
        f.m_strModel = SelText(Ix_Mode)
        f.m_strNum = SelText(Ix_SN)
        ' Type and Function cells hold display text, and these conversions turn that text into
        ' numbers for the dialog.
        f.m_iType = TypeToInt(SelText(Ix_Type))
        f.m_strUser = SelText(Ix_User)
        f.m_strUseDateS = SelText(Ix_DateS)
        f.m_strUseDateE = SelText(Ix_DateE)
        f.m_strInvalid = SelText(Ix_Invalid)
        f.m_strNote = SelText(Ix_Note)
        f.m_iFunction = FunctionToInt(SelText(Ix_Function))
        ' The Logon cell holds the text built by MakeLogonUser, and this splits it into the
        ' dialog's user and domain fields.
        SplitLogonData(SelText(Ix_Logon), f.m_strLogonUser, f.m_strLogonDom)
        Return f
    End Function

    Private Sub SetHalt(ByVal strID As String, ByVal bHalt As Boolean)
        If DB_Execute("UPDATE USBData SET [Halt]=?,[LastDate]=? WHERE [ID]=?", bHalt, Now, strID) Then
            ' Halting logs code 6 and resuming logs 7. No log row is written when the update
            ' fails.
            DB_Log(IIf(bHalt, 6, 7), strID)
        End If
    End Sub

    ''' <summary>
    ''' Writes a LogData row with the UpMode code that FormC shows, copying the memory's row as it
    ''' stands. Marks the location changed.
    ''' </summary>
    Private Sub DB_Log(ByVal iUpMode As Integer, ByVal strID As String)
        ' Both flags are set before the insert and whatever it returns, so CloseLocation saves the
        ' location.
        m_bChangeDB = True
        m_bChangeLetUSB = True
        Module2.DB_Log(m_cn, iUpMode, strID)
    End Sub

    ''' <summary>
    ''' Runs SQL whose values are passed as ? parameters, in order (NewCommand); Nothing goes in
    ''' as "".
    ''' </summary>
    Private Function DB_Execute(ByVal strSQL As String, ByVal ParamArray values() As Object) As Boolean
        Try
            For i As Integer = 0 To values.Length - 1
                ' The array is changed in place. A missing value is stored as empty text, not
                ' NULL, so NULLs must be written literally in the SQL, as in the Invalid update.
                If IsNothing(values(i)) Then values(i) = ""
            Next
            ' The ? markers are positional, so the order of the values must match the order of the
            ' markers in the SQL.
            NewCommand(m_cn, strSQL, values).Execute()
            Return True
        Catch ex As Exception
            ' Only the SQL text is logged, not the values, and the caller sees False.
            g_Log.Print(LL_ERR, " *Form2::DB_Execute() [{0}] {1}", strSQL, ex.Message)
            Return False
        End Try
    End Function
#End Region

End Class

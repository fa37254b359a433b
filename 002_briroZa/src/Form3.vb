' Edits the connection settings (host, share and data-hold days) and, in mode 0, a group name kept
' in the share's Env\Setting.ini. It also edits the reference-location list stored in the
' LocationData table through g_cnRef. Load fills the fields, and LoadInfo fills the list when a
' connection exists. EditLocation, the menus and the up/down buttons change the list, and each
' change sets m_bEdit. OK validates the fields, writes the ini settings through SaveSetting, then
' lets SaveInfo rewrite the table and close the form. m_bLoaded stays False until Shown, so check
' changes made before the form appears are not counted as edits.
Imports System.Text
Public Class Form3
    ''' <summary>
    ''' Index of the single selected row, or -1 when none or several are selected; EditLocation and
    ''' the move buttons index the list with it.
    ''' </summary>
    Private m_iSelectItem As Integer = -1
    ''' <summary>
    ''' Set by any list change; SaveInfo writes the table only when this is True.
    ''' </summary>
    Private m_bEdit As Boolean = False
    Private m_bLoaded As Boolean = False
    Public m_strServerName As String
    Public m_strShareName As String
    Public m_iHold As Integer
    ''' <summary>
    ''' 0 means the group name is read from and written to the share's ini; any other value disables
    ''' that field and skips group handling.
    ''' </summary>
    Public m_iMode As Integer = 0


    ''' <summary>
    ''' Check toggles count as edits only after Shown has set m_bLoaded.
    ''' </summary>
    Private Sub ListView1_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles ListView1.ItemCheck
        If m_bLoaded Then m_bEdit = True
    End Sub
    ''' <summary>
    ''' With exactly one row selected, Add is disabled and Edit/Delete enabled, and the reverse
    ''' otherwise. Up is off for the first row and Down for the last: with 3 rows and index 2
    ''' selected, Up is on and Down is off.
    ''' </summary>
    Private Sub ListView1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListView1.SelectedIndexChanged
        Dim bFlag As Boolean
        If ListView1.SelectedItems.Count = 1 Then
            m_iSelectItem = ListView1.SelectedItems(0).Index
            bFlag = True
        Else
            m_iSelectItem = -1
            bFlag = False
        End If
        追加AToolStripMenuItem1.Enabled = Not (bFlag)
        編集EToolStripMenuItem1.Enabled = bFlag
        削除DToolStripMenuItem1.Enabled = bFlag

        追加AToolStripMenuItem2.Enabled = Not (bFlag)
        編集EToolStripMenuItem2.Enabled = bFlag
        削除DToolStripMenuItem2.Enabled = bFlag

        If m_iSelectItem = -1 Then
            ButtonUp.Enabled = False
            ButtonDown.Enabled = False
        Else
            ButtonUp.Enabled = True
            ButtonDown.Enabled = True
            If m_iSelectItem = 0 Then
                ButtonUp.Enabled = False
            End If
            If m_iSelectItem = ListView1.Items.Count - 1 Then
                ButtonDown.Enabled = False
            End If
        End If
    End Sub

    Private Sub Form3_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        g_Log.Print(LL_INFO, "------------------------------------------- Form3_FormClosed")
    End Sub
    Private Sub Form3_Load(sender As Object, e As EventArgs) Handles Me.Load
        g_Log.Print(LL_INFO, "Form3_Load -------------------------------------------")
        Dim bFlag As Boolean = False
        m_iSelectItem = -1
        m_bLoaded = False
        追加AToolStripMenuItem1.Enabled = Not (bFlag)
        編集EToolStripMenuItem1.Enabled = bFlag
        削除DToolStripMenuItem1.Enabled = bFlag

        追加AToolStripMenuItem2.Enabled = Not (bFlag)
        編集EToolStripMenuItem2.Enabled = bFlag
        削除DToolStripMenuItem2.Enabled = bFlag
        ButtonUp.Enabled = False
        ButtonDown.Enabled = False
        m_bEdit = False
        ' A blank share name falls back to DEFAULT_SHARNAME before it is shown and used in paths.
        If m_strShareName = "" Then m_strShareName = DEFAULT_SHARNAME

        TxtShare.Text = m_strShareName
        TxtHost.Text = m_strServerName
        TxtHold.Text = m_iHold

        If m_iMode = 0 Then
            Dim sb As New StringBuilder(1024)
            Dim Ret As Integer
            Dim strFileName As String
            Dim s As String
            ' For server "srv" and share "data" the path is \\srv\data\Env\Setting.ini; a missing
            ' Group key yields "" here.
            strFileName = String.Format("\\{0}\{1}\Env\Setting.ini", m_strServerName, m_strShareName)
            Ret = GetPrivateProfileString("System", "Group", "", sb, sb.Capacity, strFileName)
            s = sb.ToString()
            TxtLocation.Text = s

        Else
            TxtLocation.Enabled = False
        End If
        ' Without a reference connection the server-list and log groups are disabled and the list
        ' stays empty.
        If IsNothing(g_cnRef) Then
            GroupServers.Enabled = False
            GroupLog.Enabled = False
        Else
            LoadInfo()
        End If
    End Sub
    ''' <summary>
    ''' Reads rows in Num order, so the list shows the order SaveInfo wrote. Null text columns
    ''' become "" and a null Select leaves the row unchecked. On an error it logs and keeps the rows
    ''' already added.
    ''' </summary>
    Private Function LoadInfo() As Integer
        Dim bFlag As Boolean = False
        ListView1.Items.Clear()
        Dim iResult As Integer
        Dim sSQL As String
        sSQL = "SELECT [Name],[Server],[Share],[Select] From LocationData Order By [Num]"
        Dim rs As ADODB.Recordset = New ADODB.Recordset

        Try
            rs.Open(sSQL, g_cnRef, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockUnspecified)
            Do Until rs.EOF
                Dim chk As String
                Dim Item As ListViewItem
                Dim val1 As String = IIf(IsDBNull(rs.Fields(0).Value), "", rs.Fields(0).Value)
                Dim val2 As String = IIf(IsDBNull(rs.Fields(1).Value), "", rs.Fields(1).Value)
                Dim val3 As String = IIf(IsDBNull(rs.Fields(2).Value), "", rs.Fields(2).Value)
                ' The Select value passes through a String here and is converted back to Boolean
                ' by the If below.
                chk = IIf(IsDBNull(rs.Fields(3).Value), False, rs.Fields(3).Value)


                Item = New ListViewItem(val1)
                Item.SubItems.Add(val2)
                Item.SubItems.Add(val3)
                If chk Then Item.Checked = True
                ListView1.Items.Add(Item)
                rs.MoveNext()
            Loop
        Catch ex As Exception
            g_Log.Print(LL_ERR, " *Form3::LoadInfo() [{0}] {1}", sSQL, ex.Message)
        End Try
        ' The recordset is closed whether the loop finished or threw.
        If rs.State = ADODB.ObjectStateEnum.adStateOpen Then rs.Close()
        rs = Nothing
        Return iResult
    End Function
    ''' <summary>Returns False, with the form left open, when the list could not be saved.</summary>
    Private Function SaveInfo() As Boolean
        Dim i As Integer
        Dim strSet As String
        Dim sSQL As String
        sSQL = "DELETE * FROM LocationData"
        ' When nothing in the list changed, the table is left untouched and the form still closes
        ' as a success.
        If Not m_bEdit Then
            g_Log.Print(LL_INFO, " *Form3::SaveInfo() 変更なし")
            Me.Close()
            Return True
        End If
        Try
            ' The table is emptied and every row rewritten, with Num set to the row index. A
            ' failed delete or insert is logged and told, and the list stays open to be saved again.
            g_cnRef.Execute(sSQL)
        Catch ex As Exception
            g_Log.Print(LL_INFO, " *Form3::SaveInfo() [{0}] {1}", sSQL, ex.Message)
            wbMessageBox("参照サーバーを保存できません。", g_APPName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End Try

        ' Each row is inserted with its on-screen position as Num. Single quotes are doubled, so
        ' O'Hara becomes 'O''Hara'. The checked state is written as a True/False literal.
        For i = 0 To ListView1.Items.Count - 1
            sSQL = "INSERT INTO LocationData([Name],[Server],[Share],[Select],[Num]) "
            strSet = String.Format("SELECT '{0}','{1}','{2}',{3},{4}",
                                   ListView1.Items(i).SubItems(0).Text.Replace("'", "''"),
                                    ListView1.Items(i).SubItems(1).Text.Replace("'", "''"),
                                    ListView1.Items(i).SubItems(2).Text.Replace("'", "''"),
                                     IIf(ListView1.Items(i).Checked, True, False),
                                    i)

            sSQL &= strSet
            Try
                g_cnRef.Execute(sSQL)
            Catch ex As Exception
                g_Log.Print(LL_INFO, " *Form3::SaveInfo() [{0}] {1}", sSQL, ex.Message)
                wbMessageBox("参照サーバーを保存できません。", g_APPName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End Try
        Next
        ' Set only after every row was inserted, so a partial failure never raises it.
        g_bChangeRefDB = True
        Me.Close()
        Return True
    End Function
    ''' <summary>
    ''' Server and share names are written to the local Env ini only when they differ, ignoring
    ''' case, from the current globals. A changed hold value goes to the share's ini as DataHold,
    ''' and the LogData Delete key in the data-path ini is cleared.
    ''' </summary>
    Private Sub SaveSetting()
        Dim strFileName As String
        Dim sb As StringBuilder
        Dim s0 As String
        Dim s As String
        Dim s2 As String
        strFileName = String.Format("{0}\Setting.ini", g_EnvPath)
        If UCase(g_ServerName) <> UCase(m_strServerName) Then WritePrivateProfileString("Info", "ServerName", m_strServerName, strFileName)
        If UCase(g_ShareName) <> UCase(m_strShareName) Then WritePrivateProfileString("Info", "ShareName", m_strShareName, strFileName)

        If g_iHold <> m_iHold Then
            strFileName = String.Format("\\{0}\{1}\Env\Setting.ini", m_strServerName, m_strShareName)
            WritePrivateProfileString("Info", "DataHold", m_iHold, strFileName)

            strFileName = String.Format("{0}\Setting.ini", g_DataPath)
            WritePrivateProfileString("LogData", "Delete", "", strFileName)
        End If
        ' In mode 0 it gives up silently if the share root is missing and creates Env if needed.
        ' An empty stored group is written directly. A group that differs, ignoring case, is
        ' overwritten only when the user answers Yes.
        If m_iMode = 0 Then
            s2 = String.Format("\\{0}\{1}", m_strServerName, m_strShareName)
            If Not System.IO.Directory.Exists(s2) Then Exit Sub

            s2 = String.Format("\\{0}\{1}\Env", m_strServerName, m_strShareName)
            If Not System.IO.Directory.Exists(s2) Then
                System.IO.Directory.CreateDirectory(s2)
            End If

            strFileName = String.Format("{0}\Setting.ini", s2)
            sb = New StringBuilder(1024)
            GetPrivateProfileString("System", "Group", "", sb, sb.Capacity, strFileName)
            s0 = sb.ToString()
            s = TxtLocation.Text.Trim
            If s0 = "" Then
                WritePrivateProfileString("System", "Group", s, strFileName)
            Else
                If s0.ToUpper <> s.ToUpper Then
                    Dim sMsg As String
                    Dim ret As Integer
                    sMsg = String.Format("グループ名が登録されています。[{0}]" & vbNewLine & "グループ名を変更しますか？", s0)
                    ret = wbMessageBox(sMsg, g_APPName, MessageBoxButtons.YesNo, MessageBoxIcon.Question, 2)
                    If ret = DialogResult.Yes Then
                        WritePrivateProfileString("System", "Group", s, strFileName)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Host and share are trimmed and must not be empty. Hold must parse as an integer from 1 to
    ''' 400. Text such as "abc" makes CInt throw, so iDay stays 0 and TxtHold gets focus. The first
    ''' bad field takes focus and nothing is saved.
    ''' </summary>
    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click
        Dim iDay As Integer = 0
        TxtHost.Text = TxtHost.Text.Trim
        TxtShare.Text = TxtShare.Text.Trim
        Try
            iDay = CInt(TxtHold.Text)
        Catch ex As Exception
        End Try
        If TxtHost.Text = "" Then
            TxtHost.Focus()
            Exit Sub
        End If
        If TxtShare.Text = "" Then
            TxtShare.Focus()
            Exit Sub
        End If
        If iDay < 1 Or iDay > 400 Then
            TxtHold.Focus()
            Exit Sub
        End If
        m_strShareName = TxtShare.Text
        m_strServerName = TxtHost.Text
        m_iHold = iDay
        ' SaveSetting runs first because SaveInfo calls Me.Close when it saved.
        SaveSetting()
        If Not SaveInfo() Then Exit Sub
        Me.DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' Mode 0 adds, 1 edits the selected row and 2 deletes it at once without a dialog. Form9
    ''' receives the list itself and the mode. On OK, an edit replaces the row's three texts and an
    ''' add appends an unchecked row. Cancel leaves both the list and m_bEdit as they were.
    ''' </summary>
    Private Sub EditLocation(iMode As Integer)
        Dim f As New Form9
        Select Case iMode
            Case 1
                f.m_strLocationName = ListView1.Items(m_iSelectItem).SubItems(0).Text
                f.m_strServerName = ListView1.Items(m_iSelectItem).SubItems(1).Text
                f.m_strShareName = ListView1.Items(m_iSelectItem).SubItems(2).Text
            Case 2
                ListView1.Items.RemoveAt(m_iSelectItem)
                m_bEdit = True
                Exit Sub
            Case Else
                f.m_strLocationName = ""
                f.m_strServerName = ""
                f.m_strShareName = ""
        End Select
        f.m_List = ListView1
        f.m_iMode = iMode

        If f.ShowDialog() = DialogResult.OK Then
            Select Case iMode
                Case 1
                    ListView1.Items(m_iSelectItem).SubItems(0).Text = f.m_strLocationName
                    ListView1.Items(m_iSelectItem).SubItems(1).Text = f.m_strServerName
                    ListView1.Items(m_iSelectItem).SubItems(2).Text = f.m_strShareName
                Case 2
                Case Else
                    Dim Item As ListViewItem
                    Item = New ListViewItem(f.m_strLocationName)
                    Item.SubItems.Add(f.m_strServerName)
                    Item.SubItems.Add(f.m_strShareName)
                    ListView1.Items.Add(Item)
            End Select
            m_bEdit = True
        End If
    End Sub
    Private Sub 追加AToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles 追加AToolStripMenuItem1.Click
        EditLocation(0)
    End Sub
    Private Sub 編集EToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles 編集EToolStripMenuItem1.Click
        EditLocation(1)
    End Sub
    Private Sub 削除DToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles 削除DToolStripMenuItem1.Click
        EditLocation(2)
    End Sub

    ''' <summary>
    ''' Closes without saving, so any list edits are discarded.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click
        Me.Close()
    End Sub


    Private Sub 追加AToolStripMenuItem2_Click(sender As Object, e As EventArgs) Handles 追加AToolStripMenuItem2.Click
        EditLocation(0)
    End Sub

    Private Sub 編集EToolStripMenuItem2_Click(sender As Object, e As EventArgs) Handles 編集EToolStripMenuItem2.Click
        EditLocation(1)
    End Sub

    Private Sub 削除DToolStripMenuItem2_Click(sender As Object, e As EventArgs) Handles 削除DToolStripMenuItem2.Click
        EditLocation(2)
    End Sub

    ''' <summary>
    ''' Removes the row and reinserts it one place earlier. The button is enabled only when the
    ''' index is above 0, so idx - 1 is never negative: row 2 moves to 1.
    ''' </summary>
    Private Sub ButtonUp_Click(sender As Object, e As EventArgs) Handles ButtonUp.Click
        m_bEdit = True
        Dim idx As Integer = m_iSelectItem
        Dim Item As ListViewItem = New ListViewItem
            Item = ListView1.Items(m_iSelectItem)
            ListView1.Items.RemoveAt(m_iSelectItem)
            ListView1.Items.Insert(idx - 1, Item)
    End Sub

    ''' <summary>
    ''' After RemoveAt the list is one shorter. Because the button is off for the last row, idx + 1
    ''' is at most the new count and remains a valid insert position.
    ''' </summary>
    Private Sub ButtonDown_Click(sender As Object, e As EventArgs) Handles ButtonDown.Click
        m_bEdit = True
        Dim idx As Integer = m_iSelectItem
        Dim Item As ListViewItem = New ListViewItem
            Item = ListView1.Items(m_iSelectItem)
            ListView1.Items.RemoveAt(m_iSelectItem)
            ListView1.Items.Insert(idx + 1, Item)
    End Sub


    ''' <summary>
    ''' From here on, check toggles mark the list as edited.
    ''' </summary>
    Private Sub Form3_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        m_bLoaded = True
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedSingle
    End Sub
End Class

Partial Public Class Form5
    Inherits System.Windows.Forms.Form

#Region "メンバ変数"
    ' 使用記録の検索条件: Form6 gets the previous ones back on the next search.
    Private m_strStart As String = ""
    ''' <summary>
    ''' Both period fields are turned into dates with Date.Parse in ShowLog, and they go to and from
    ''' Form6 unchanged between searches.
    ''' </summary>
    Private m_strEnd As String = ""
    Private m_strFile As String = ""            '// ファイル名
    Private m_strUser As String = ""            '// 使用者
    Private m_strPC As String = ""              '// コンピューター名
    ''' <summary>
    ''' DataType codes are kept as one comma-separated string, e.g. "1,2". ShowLog turns each code
    ''' into its own In parameter.
    ''' </summary>
    Private m_strDataType As String = ""        '// 操作 (LogData.DataType の一覧 "1,2")
    ''' <summary>
    ''' Compared for equality against LogData.Location, so it must match a CmbGroup entry exactly.
    ''' </summary>
    Private m_strGroup As String = ""           '// グループ (LogData.Location, "" は全て)
#End Region

    ''' <summary>
    ''' 使用記録の検索: asks Form6 for the conditions, collects the logs, then lists the rows found.
    ''' </summary>
    Private Sub SearchLog()
        Dim f As New Form6
        f.m_strStart = m_strStart
        f.m_strEnd = m_strEnd
        f.m_strFile = m_strFile
        f.m_strUser = m_strUser
        f.m_strPC = m_strPC
        f.m_strDataType = m_strDataType
        ' グループ: 全て, then the locations whose logs CollectLog reads; the previous choice selected.
        f.CmbGroup.Items.Add("")
        ' LogLocations gives the own group first and then the checked reference locations, so this
        ' list names the same groups that CollectLog stores rows under.
        For Each loc As _Location In LogLocations()
            f.CmbGroup.Items.Add(loc.m_strLocation)
        Next
        ' IndexOf gives -1 when the previous group is no longer listed, for example after its
        ' reference was unchecked. Math.Max then falls back to index 0, the empty "all" entry.
        f.CmbGroup.SelectedIndex = Math.Max(0, f.CmbGroup.Items.IndexOf(m_strGroup))
        If f.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
        m_strStart = f.m_strStart
        m_strEnd = f.m_strEnd
        m_strFile = f.m_strFile
        m_strUser = f.m_strUser
        m_strPC = f.m_strPC
        m_strDataType = f.m_strDataType
        ' The group is read from the combo box after the dialog closes, since Form6 has no field
        ' of its own for it.
        m_strGroup = f.CmbGroup.Text

        Me.Cursor = Cursors.WaitCursor
        ' Collecting first puts logs uploaded since the last search into LogData, so ShowLog's
        ' query sees them.
        Call CollectLog()
        Call ShowLog()
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Lists the LogData rows of the conditions, newest first. The period covers whole days.
    ''' </summary>
    Private Sub ShowLog()
        Dim values As New List(Of Object)
        Dim strSQL As String = "SELECT [DateTime],[DataType],[Operation],[PCName],[UserName],[USBID],[FileName],[Location] FROM LogData WHERE [DateTime] >= ? AND [DateTime] < ?"
        values.Add(Date.Parse(m_strStart).Date)
        ' The end bound is exclusive midnight of the next day. An end day D gives DateTime < D+1
        ' 00:00, so a row at 23:59:59 on D is still listed.
        values.Add(Date.Parse(m_strEnd).Date.AddDays(1))
        Dim strIn As String = ""
        For Each s As String In m_strDataType.Split(","c)
            ' For "1,2" the loop builds "?,?" and adds the parameters 1 and 2. The order in which
            ' values are added must match the order of the ? marks in strSQL.
            strIn &= IIf(strIn = "", "?", ",?")
            values.Add(CInt(s))
        Next
        strSQL &= " AND [DataType] In (" & strIn & ")"
        Dim cond() As String = {"[FileName]", m_strFile, "[UserName]", m_strUser, "[PCName]", m_strPC}
        ' i takes 0, 2 and 4 to step through column and value pairs. An empty value adds no
        ' condition, and a filled one matches anywhere in the column through the surrounding %
        ' signs.
        For i As Integer = 0 To 4 Step 2
            If cond(i + 1) <> "" Then
                strSQL &= " AND " & cond(i) & " Like ?"
                values.Add("%" & cond(i + 1) & "%")
            End If
        Next
        If m_strGroup <> "" Then
            strSQL &= " AND [Location] = ?"
            values.Add(m_strGroup)
        End If
        strSQL &= " Order By [DateTime] DESC"

        Dim kinds() As String = {"USB認証", "USBメモリ使用", "ファイル操作", "システム通知"}
        ListViewLog.BeginUpdate()
        ListViewLog.Items.Clear()
        Dim cn As New ADODB.Connection
        Try
            cn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & g_LogDBFile & ";"
            cn.Open()
            Dim rs As ADODB.Recordset = NewCommand(cn, strSQL, values.ToArray()).Execute()
            Do Until rs.EOF
                ' DataType indexes kinds directly, so 0 to 3 give USB認証 to システム通知.
                Dim iType As Integer = rs.Fields(1).Value
                Dim strOp As String = ""
                If Not IsDBNull(rs.Fields(2).Value) Then
                    If iType = LOG_USB Then
                        ' Operation 1 is 使用開始, written for B1 lines. Any other value, such as the
                        ' 3 written for B2, shows as 使用終了.
                        strOp = IIf(rs.Fields(2).Value = 1, "使用開始", "使用終了")
                    Else
                        ' Choose maps 1, 2 and 3 to the names that ModeToOperation's numbers stand
                        ' for.
                        strOp = Choose(rs.Fields(2).Value, "作成", "確認", "削除")
                    End If
                End If
                Dim item As New ListViewItem(CDate(rs.Fields(0).Value).ToString("yyyy/MM/dd HH:mm:ss"))
                item.SubItems.Add(kinds(iType))
                item.SubItems.Add(strOp)
                ' Fields 3 to 7 are PCName, UserName, USBID, FileName and Location, in the SELECT
                ' order. A NULL among them shows as an empty cell.
                For i As Integer = 3 To 7
                    item.SubItems.Add(IIf(IsDBNull(rs.Fields(i).Value), "", rs.Fields(i).Value))
                Next
                ListViewLog.Items.Add(item)
                rs.MoveNext()
            Loop
            rs.Close()
            cn.Close()
        Catch ex As Exception
            g_Log.Print(LL_ERR, " *Form5::ShowLog() [{0}] {1}", strSQL, ex.Message)
        End Try
        ' EndUpdate is outside the Try, so after an error the list is redrawn with the rows added
        ' before the failure.
        ListViewLog.EndUpdate()
    End Sub

End Class

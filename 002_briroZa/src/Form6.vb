''' <summary>
''' 検索条件
''' </summary>
Public Class Form6
    ''' <summary>
    ''' Fields carry the search conditions both ways: the caller can set them before showing the
    ''' dialog so Form6_Shown prefills the controls, and ButtonOK_Click rewrites them on OK. An
    ''' empty string makes Form6_Shown use its defaults.
    ''' </summary>
    Public m_strStart As String
    Public m_strEnd As String
    Public m_strFile As String
    Public m_strUser As String
    Public m_strPC As String
    Public m_strDataType As String
    Public m_strGroup As String

    '
    ' [機能]
    '	開始ボタンが押された
    '
    Private Sub ButtonOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
        Dim bCheck As Boolean
        '
        '日付チェック
        '
        If DateTime.Parse(DTEnd.Value) < DateTime.Parse(DTStart.Value) Then
            ' If the end date is before the start date, focus moves to the end picker and the
            ' dialog stays open with no message.
            DTEnd.Focus()
            Exit Sub
        End If
        '
        '操作選択
        '
        bCheck = ChkOp1.Checked Or ChkOp2.Checked Or ChkOp3.Checked Or ChkOp4.Checked
        ' At least one of the four operation boxes must be checked before the conditions are
        ' accepted.
        If bCheck = False Then
            Call wbMessageBox("操作 が選択されていません。", g_APPName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        m_strStart = DTStart.Value.ToString("yyyy/MM/dd ")
        m_strEnd = DTEnd.Value.ToString("yyyy/MM/dd")

        m_strFile = TxtFile.Text

        m_strUser = TxtUser.Text
        m_strPC = TxtPC.Text
        '
        'イベント
        '
        m_strDataType = ""
        If ChkOp1.Checked Then
            m_strDataType = m_strDataType & "0,"
        End If
        '
        'USBメモリ
        If ChkOp2.Checked Then
            m_strDataType = m_strDataType & "1,"
        End If
        '
        'ファイル操作
        If ChkOp3.Checked Then
            m_strDataType = m_strDataType & "2,"
        End If
        '
        'システム通知
        If ChkOp4.Checked Then
            m_strDataType = m_strDataType & "3,"
        End If
        Dim i As Integer = m_strDataType.Length
        If i > 0 Then
            m_strDataType = m_strDataType.Substring(0, i - 1)
        End If
        ' The OK result tells the caller that the fields now hold the new conditions.
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    '
    ' [機能]
    '   表示された
    '
    Private Sub Form6_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown

        ' An empty end defaults to today. An empty start defaults to g_iHold minus 1 days back, so
        ' g_iHold = 7 gives seven days including today.
        If m_strEnd = "" Then
            DTEnd.Value = Now.ToString("yyyy/MM/dd")
        Else
            DTEnd.Value = m_strEnd
        End If

        Dim wdate As Date
        If m_strStart = "" Then
            wdate = DateAndTime.DateAdd(DateInterval.Day, -1 * (g_iHold - 1), Date.Now)
            DTStart.Value = wdate.ToString("yyyy/MM/dd")
        Else
            DTStart.Value = m_strStart
        End If

        ' Form6_Load disables these controls before Shown runs, and here they are re-enabled by
        ' function flag. ChkOp4 is enabled by either flag.
        If g_bFuncAttest = True Then
            ChkOp1.Enabled = True
            ChkOp4.Enabled = True
        End If
        If g_bFuncMemory = True Then
            ChkOp2.Enabled = True
            ChkOp3.Enabled = True
            ChkOp4.Enabled = True
            TxtFile.Enabled = True
            TxtFile.Text = m_strFile
        End If

        TxtFile.Text = m_strFile
        TxtUser.Text = m_strUser
        TxtPC.Text = m_strPC

        ' With no saved list, the default boxes follow the enabled functions. Otherwise each code
        ' digit found checks its box, so "1,3" checks ChkOp2 and ChkOp4.
        If m_strDataType = "" Then
            If g_bFuncAttest Then
                ChkOp1.Checked = True
            End If
            If g_bFuncMemory Then
                ChkOp3.Checked = True
            End If

        Else
            If m_strDataType.IndexOf("0") >= 0 Then
                ChkOp1.Checked = True
            End If
            If m_strDataType.IndexOf("1") >= 0 Then
                ChkOp2.Checked = True
            End If
            If m_strDataType.IndexOf("2") >= 0 Then
                ChkOp3.Checked = True
            End If
            If m_strDataType.IndexOf("3") >= 0 Then
                ChkOp4.Checked = True
            End If
        End If
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog

    End Sub

    '
    ' [機能]
    '	ロードされた
    '
    Private Sub Form6_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ChkOp1.Enabled = False
        ChkOp2.Enabled = False
        ChkOp3.Enabled = False
        ChkOp4.Enabled = False
        TxtFile.Enabled = False
        ' Passing False ignores the user's regional overrides for this thread's UI culture.
        Dim ci As New System.Globalization.CultureInfo("ja-JP", False)
        System.Threading.Thread.CurrentThread.CurrentUICulture = ci

    End Sub


End Class

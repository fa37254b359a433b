''' <summary>
''' 参照サーバーの追加 (m_iMode 0) と編集 (m_iMode 1)。Form3 が開く。
''' </summary>
Public Class Form9
    Public m_strLocationName As String
    Public m_strServerName As String
    Public m_strShareName As String
    ''' <summary>
    ''' Form3's list of reference servers; a name and server pair already in it is refused, except
    ''' the selected row when editing.
    ''' </summary>
    Public m_List As ListView
    ''' <summary>
    ''' 1 sets the edit title and lets the selected row of m_List keep its own name and server.
    ''' </summary>
    Public m_iMode As Integer = 0

    Private Sub Form9_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = IIf(m_iMode = 1, "参照サーバーの編集", "参照サーバーの追加")
        TxtLocation.Text = m_strLocationName
        TxtHost.Text = m_strServerName
        ' An empty share falls back to the default share.
        If m_strShareName = "" Then m_strShareName = DEFAULT_SHARNAME
        TxtShare.Text = m_strShareName
    End Sub

    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click
        ' The trimmed text is written back to the boxes, so the values checked and returned carry
        ' no outer spaces.
        TxtLocation.Text = TxtLocation.Text.Trim
        TxtHost.Text = TxtHost.Text.Trim
        TxtShare.Text = TxtShare.Text.Trim
        ' A missing group or server keeps the dialog open with the caret in the empty box. No
        ' message is shown.
        If TxtLocation.Text = "" Then
            TxtLocation.Focus()
            Exit Sub
        End If
        If TxtHost.Text = "" Then
            TxtHost.Focus()
            Exit Sub
        End If
        If TxtShare.Text = "" Then TxtShare.Text = DEFAULT_SHARNAME

        If Not IsNothing(m_List) Then
            Dim iSelf As Integer = -1
            ' In edit mode the row being edited is skipped. Otherwise iSelf stays -1 and every row
            ' is compared.
            If m_iMode = 1 AndAlso m_List.SelectedItems.Count = 1 Then iSelf = m_List.SelectedItems(0).Index
            For i As Integer = 0 To m_List.Items.Count - 1
                ' Only group and server are compared, and case is ignored, so "Tokyo"/"SRV1"
                ' clashes with "tokyo"/"srv1" whatever the shares are.
                If i <> iSelf AndAlso UCase(m_List.Items(i).SubItems(0).Text) = UCase(TxtLocation.Text) _
                    AndAlso UCase(m_List.Items(i).SubItems(1).Text) = UCase(TxtHost.Text) Then
                    wbMessageBox("同じグループ名とサーバー名が登録されています。", g_APPName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    TxtLocation.Focus()
                    Exit Sub
                End If
            Next
        End If

        ' The public fields are overwritten only after every check passes. Cancel leaves the
        ' caller's values as they were.
        m_strLocationName = TxtLocation.Text
        m_strServerName = TxtHost.Text
        m_strShareName = TxtShare.Text
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub
End Class

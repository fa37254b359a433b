''' <summary>
''' Fills List1 from the USBData table over the ADODB connection that the caller assigns to m_cn,
''' with the largest Num first. Each row becomes an item showing Num with User as its second column;
''' ID is read but not displayed.
''' </summary>
Public Class FormJ
    Public m_cn As ADODB.Connection = Nothing

    Private Sub FormJ_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        LoadData()
    End Sub

    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs)
        LoadData()
    End Sub

    Private Sub List1_ColumnClick(sender As Object, e As System.Windows.Forms.ColumnClickEventArgs) Handles List1.ColumnClick
    End Sub

    Private Sub LoadData()
        If IsNothing(m_cn) Then
            Exit Sub
        End If
        List1.Items.Clear()
        ' Removing any sorter keeps rows in the query's descending Num order as they are added.
        List1.ListViewItemSorter = Nothing
        List1.BeginUpdate()
        Dim RS As New ADODB.Recordset
        Dim sql As String = "SELECT [ID],[Num],[User] From USBData Order By [Num] DESC"
        Try
            RS.Open(sql, m_cn, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockUnspecified)
            Do Until RS.EOF
                ' DBNull fields become empty strings, so a null Num still produces an item.
                Dim sID As String = IIf(IsDBNull(RS.Fields(0).Value), "", RS.Fields(0).Value)
                Dim sNum As String = IIf(IsDBNull(RS.Fields(1).Value), "", RS.Fields(1).Value)
                Dim sUser As String = IIf(IsDBNull(RS.Fields(2).Value), "", RS.Fields(2).Value)
                Dim itm As New ListViewItem(sNum)
                itm.SubItems.Add(sUser)
                List1.Items.Add(itm)
                RS.MoveNext()
            Loop
        Catch ex As Exception
            ' On failure the rows already read stay listed; Finally closes the recordset and
            ' EndUpdate still runs.
            g_Log.Print(LL_ERR, " *FormJ::LoadData() [{0}] {1}", sql, ex.Message)
        Finally
            Try
                RS.Close()
            Catch ex2 As Exception

            End Try
            RS = Nothing
        End Try
        List1.EndUpdate()
    End Sub
End Class

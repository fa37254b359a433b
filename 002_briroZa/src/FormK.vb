''' <summary>
''' Edits the allowed-URL list in m_AllowURLList, which is used 1-based: slot 0 stays empty and the
''' upper bound equals the entry count. Load copies slots 1 onward into List1, Add appends trimmed
''' text unless it matches an entry ignoring case, Delete moves the selected entry back into the
''' text box for editing, and OK rebuilds the array from List1 while Cancel leaves it untouched.
''' </summary>
Public Class FormK
    Public m_AllowURLList(0) As String

    Private Sub FormK_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        List1.Items.Clear()
        Dim c As Integer = UBound(m_AllowURLList, 1)
        ' The initial one-slot array has upper bound 0, so nothing is loaded.
        If c > 0 Then
            For i As Integer = 1 To c
                List1.Items.Add(m_AllowURLList(i))
            Next
        End If
        TextURL.Text = "http://"
    End Sub

    Private Sub ButtonOK_Click(sender As System.Object, e As System.EventArgs) Handles ButtonOK.Click
        Dim c As Integer = List1.Items.Count
        ' Three items give indices 0 to 3, filling slots 1 to 3.
        ReDim m_AllowURLList(c)
        For i As Integer = 0 To c - 1
            m_AllowURLList(i + 1) = List1.Items(i)
        Next
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub ButtonCancel_Click(sender As System.Object, e As System.EventArgs) Handles ButtonCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub ButtonAdd_Click(sender As System.Object, e As System.EventArgs) Handles ButtonAdd.Click
        TextURL.Text = Trim(TextURL.Text)
        Dim str As String = TextURL.Text
        Select Case str
            Case ""
                TextURL.Focus()
                Exit Sub
            Case Else
                Dim i As Integer
                For i = 0 To List1.Items.Count - 1
                    If UCase(str) = UCase(List1.Items(i)) Then Exit Sub
                Next
                List1.Items.Add(str)
                TextURL.Text = "http://"
                TextURL.Focus()
        End Select
    End Sub

    Private Sub ButtonDelete_Click(sender As System.Object, e As System.EventArgs) Handles ButtonDelete.Click
        Dim i As Integer = List1.SelectedIndex
        If i >= 0 Then
            TextURL.Text = CStr(List1.Items(i))
            List1.Items.RemoveAt(i)
            TextURL.Focus()
        End If
    End Sub
End Class

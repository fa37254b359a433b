Imports System.Windows.Forms

Module Module1
    Public Function wbMessageBox(ByVal msg As String, ByVal title As String, _
        ByVal button As MessageBoxButtons, ByVal icon As MessageBoxIcon) As DialogResult

        ' Passes 0 as the default button, which FormMsg treats like 1, so the leftmost button gets
        ' focus.
        Return wbMessageBox(msg, title, button, icon, 0)
    End Function
    Public Function wbMessageBox(ByVal msg As String, ByVal title As String, _
        ByVal button As MessageBoxButtons, ByVal icon As MessageBoxIcon, defbutton As Integer) As DialogResult

        '戻り値を格納
        Dim result As DialogResult

        'MessageBoxの表示
        Dim fms As New FormMsg(icon, button, title, msg)
        fms.m_iDefButton = defbutton
        ' Blocks until the form closes; the result is the DialogResult set by a button or by
        ' FormClosing.
        result = fms.ShowDialog()

        Return result
    End Function
End Module

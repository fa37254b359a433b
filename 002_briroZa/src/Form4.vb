' Edits one device record through public fields that serve as both input and output. The Load
' handler copies the fields into the controls and uses m_iMode to decide which controls can be
' edited. The OK handler checks the controls, copies them back into the same fields and sets
' DialogResult.OK. The modes are 0 add, 1 update, 2 view, 3 invalidate, 4 authentication
' registration and 5 cancel invalidation; a non-empty m_strInvalid marks an invalidated record,
' which locks most editing in update mode. A FormJ reference window can be opened beside the
' dialog; it shares m_cn and is closed when this form closes.
Imports ADODB

Public Class Form4
    ''' <summary>
    ''' Selects the task, using the values 0 to 5 tested in Load, Shown and the OK handler; any
    ''' other value gets the read-only, view-style layout.
    ''' </summary>
    Public m_iMode As Integer
    Public m_strPurchase As String
    Public m_strID As String
    Public m_strMaker As String
    Public m_strModel As String
    Public m_strNum As String
    Public m_iType As Integer
    Public m_strUser As String
    Public m_strUseDateS As String
    Public m_strUseDateE As String
    ''' <summary>
    ''' Invalidation date as text; empty means the record is active, and a non-empty value in update
    ''' mode disables the device, OK, function and logon groups.
    ''' </summary>
    Public m_strInvalid As String
    Public m_strNote As String
    ''' <summary>
    ''' Bit flags read and written the same way: 1 is memory, 2 is attest, 3 is both.
    ''' </summary>
    Public m_iFunction As Integer
    Public m_strLogonUser As String
    Public m_strLogonDom As String
    ''' <summary>
    ''' Parent used for the duplicate logon check in modes 1 and 4; m_OyaForm1 is asked when set,
    ''' otherwise m_OyaForm2.
    ''' </summary>
    Public m_OyaForm1 As briroZa.Form1
    Public m_OyaForm2 As briroZa.Form2

    ''' <summary>
    ''' Reference window opened by ButtonRef; it is reused while open and rebuilt once disposed.
    ''' </summary>
    Private m_frmJ As FormJ = Nothing
    Public m_cn As ADODB.Connection = Nothing

    ''' <summary>
    ''' Prefix and last used number that seed the two serial boxes shown in add mode.
    ''' </summary>
    Public m_strNumPrefix As String
    Public m_iLastNum As Integer

    ''' <summary>
    ''' Closes the reference window together with this form; any exception from that is swallowed.
    ''' </summary>
    Private Sub Form4_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        g_Log.Print(LL_INFO, "------------------------------------------- Form4_FormClosed")
        Try
            If IsNothing(m_frmJ) = False Then
                m_frmJ.Close()
            End If
        Catch ex As Exception

        End Try
    End Sub
    Private Sub Form4_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


        g_Log.Print(LL_INFO, "Form4_Load -------------------------------------------")

        ' An empty purchase date defaults to the current time, written as text so it can still be
        ' edited.
        If m_strPurchase = "" Then
            TxtData5.Text = Now()
        Else
            TxtData5.Text = m_strPurchase
        End If
        TxtData1.Text = m_strID
        TxtData2.Text = m_strMaker
        TxtData3.Text = m_strModel
        TxtData4.Text = m_strNum

        If m_iType = 0 Then
            Radio1.Checked = True
        Else
            Radio2.Checked = True
        End If

        TxtUser.Text = m_strUser
        ' Empty start or end dates fall back to the global defaults before conversion to DateTime.
        DTUseStart.Value = CType(IIf(m_strUseDateS = "", g_strUSBStart, m_strUseDateS), DateTime)
        DTUseEnd.Value = CType(IIf(m_strUseDateE = "", g_strUSBEnd, m_strUseDateE), DateTime)
        If m_strInvalid = "" Then
            ' Modes 3 and 5 ask for an invalidation or cancellation date, so they prefill it with
            ' now; other modes leave it blank.
            If m_iMode = 3 Or m_iMode = 5 Then
                TxtNO1.Text = Now()
            Else
                TxtNO1.Text = ""
            End If
        Else
            TxtNO1.Text = m_strInvalid
        End If

        TxtNO2.Text = m_strNote

        ' Values other than 1 to 3 leave both boxes unchecked.
        Select Case m_iFunction
            Case 1
                ChkMemory.Checked = True
            Case 2
                ChkAttest.Checked = True
            Case 3
                ChkMemory.Checked = True
                ChkAttest.Checked = True
        End Select

        TxtLogonUser.Text = m_strLogonUser
        TxtLogonDomain.Text = m_strLogonDom

        ' Device fields are editable only when adding, or when updating a record that is not
        ' invalidated.
        Select Case m_iMode
            Case 0  '追加
                TxtData2.ReadOnly = False
                TxtData3.ReadOnly = False
                TxtData4.ReadOnly = False
                TxtData5.ReadOnly = False
                GroupUSB.Enabled = True
            Case 1  '更新
                If m_strInvalid = "" Then
                    TxtData2.ReadOnly = False
                    TxtData3.ReadOnly = False
                    TxtData4.ReadOnly = False
                    TxtData5.ReadOnly = False
                    GroupUSB.Enabled = True
                Else
                    TxtData2.ReadOnly = True
                    TxtData3.ReadOnly = True
                    TxtData4.ReadOnly = True
                    TxtData5.ReadOnly = True
                    GroupUSB.Enabled = False
                End If
            Case Else
                TxtData2.ReadOnly = True
                TxtData3.ReadOnly = True
                TxtData4.ReadOnly = True
                TxtData5.ReadOnly = True
                GroupUSB.Enabled = False
        End Select
        Select Case m_iMode
            Case 4      '登録認証
                TxtUser.ReadOnly = False
            Case Else
                TxtUser.ReadOnly = True
        End Select

        ' In update mode OK is enabled only for an active record that already has a user; mode 4
        ' always allows it.
        Select Case m_iMode
            Case 1      '更新
                If m_strInvalid = "" Then
                    GroupOK.Enabled = True
                    If TxtUser.Text = "" Then
                        GroupOK.Enabled = False
                    Else
                    End If
                Else
                    GroupOK.Enabled = False
                End If
            Case 4      '認証
                GroupOK.Enabled = True
            Case Else
                GroupOK.Enabled = False
        End Select

        Select Case m_iMode
            Case 1      '更新（無効化情報表示のみ）
                If m_strInvalid = "" Then
                    GroupNO.Enabled = False
                Else
                    GroupNO.Enabled = True
                End If

            Case 3      '無効化
                GroupNO.Enabled = True
                TxtNO1.ReadOnly = False
                TxtNO2.ReadOnly = False
                GroupNO.Text = "無効化"
                Label5.Text = "無効化日："

            Case 5      '無効化解除
                GroupNO.Enabled = True
                TxtNO1.ReadOnly = False
                TxtNO2.ReadOnly = False
                GroupNO.Text = "無効化解除"
                Label5.Text = "解除日："

            Case Else
                GroupNO.Enabled = False

        End Select

        ' Even when the group is enabled, each box follows its global feature flag, so a feature
        ' that is turned off cannot be ticked.
        Select Case m_iMode
            Case 0      '追加
                GroupFunction.Enabled = True
                ChkAttest.Enabled = g_bFuncAttest
                ChkMemory.Enabled = g_bFuncMemory
            Case 1      '更新
                If m_strInvalid = "" Then
                    GroupFunction.Enabled = True
                    If TxtUser.Text = "" Then
                        GroupFunction.Enabled = False
                    Else
                    End If
                Else
                    GroupFunction.Enabled = False
                End If
                If GroupFunction.Enabled = True Then
                    ChkAttest.Enabled = g_bFuncAttest
                    ChkMemory.Enabled = g_bFuncMemory
                End If
            Case 4      '認証
                GroupFunction.Enabled = True
                ChkAttest.Enabled = g_bFuncAttest
                ChkMemory.Enabled = g_bFuncMemory
            Case Else
                GroupFunction.Enabled = False
        End Select
        ' The logon group also depends on the attest feature, because the logon user is checked
        ' only as part of authentication keys.
        Select Case m_iMode
            Case 0      '追加
                GroupLogon.Enabled = False
            Case 1      '更新
                If m_strInvalid = "" Then
                    GroupLogon.Enabled = g_bFuncAttest
                    If TxtUser.Text = "" Then
                        GroupLogon.Enabled = False
                    Else
                    End If
                Else
                    GroupLogon.Enabled = False
                End If
            Case 4      '認証
                GroupLogon.Enabled = g_bFuncAttest
            Case Else
                GroupLogon.Enabled = False
        End Select

        ' Add mode swaps the single serial box for a prefix box and a numeric box at the same
        ' position. The reference button is hidden when no connection was given.
        If m_iMode = 0 Then
            If IsNothing(m_cn) Then
                ButtonRef.Visible = False
            End If
            TxtData4.Visible = False
            TxtData4a.Visible = True
            TxtData4b.Visible = True
            TxtData4a.Location = New Point(82, 103)
            TxtData4b.Location = New Point(186, 103)
            TxtData4a.Text = m_strNumPrefix
            ' The default serial is the last used number plus one, padded to three digits. For
            ' example, m_iLastNum = 41 gives "042", and 999 gives "1000".
            TxtData4b.Text = String.Format("{0:000}", m_iLastNum + 1)
        Else
            ButtonRef.Visible = False
            TxtData4.Visible = True
            TxtData4.Location = New Point(82, 103)
            TxtData4a.Visible = False
            TxtData4b.Visible = False
        End If

    End Sub
    ''' <summary>
    ''' Moves focus to the first field the current mode expects, then fixes the border so the dialog
    ''' cannot be resized.
    ''' </summary>
    Private Sub Form4_Shown(sender As Object, e As System.EventArgs) Handles MyBase.Shown
        Select Case m_iMode
            Case 1  '更新
                If m_strInvalid = "" Then
                    TxtData5.Focus()
                Else
                    TxtNO1.Focus()
                End If
            Case 2  '参照
                TxtNO1.Focus()
            Case 3  '無効化
                TxtNO1.Focus()
            Case 4  '登録認証
                TxtUser.Focus()
            Case 5
                TxtNO1.Focus()
            Case Else
                ' The Focus calls run in sequence and the last one wins: focus goes to the maker
                ' box if it is empty, else to the model box if that is empty, else to the numeric
                ' serial box.
                TxtData4b.Focus()
                If TxtData3.Text = "" Then
                    TxtData3.Focus()
                End If
                If TxtData2.Text = "" Then
                    TxtData2.Focus()
                End If
                Exit Select

        End Select

        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
    End Sub
    ''' <summary>
    ''' Checks the input for the current mode, writes every field back, and sets DialogResult.OK
    ''' only when every check passes.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOK.Click


        Dim bChk2 As Boolean = False
        Dim bChk3 As Boolean = False
        Dim bChk4 As Boolean = False
        Dim bChk5 As Boolean = False
        Dim bChkNO As Boolean = False
        Dim bChkNO2 As Boolean = False
        Dim bChk4a As Boolean = False
        Dim bChkUser As Boolean = False

        ' The mode decides which checks run; mode 2 runs none, so OK in view mode only copies the
        ' values back.
        Select Case m_iMode
            Case 0  '追加
                bChk2 = True
                bChk3 = True
                bChk4 = False
                bChk5 = True
                bChk4a = True
            Case 1  '更新
                bChk2 = True
                bChk3 = True
                bChk4 = True
                bChk5 = True
                bChkNO2 = True
            Case 2  '参照
            Case 3  '無効化（更新）
                bChkNO = True
            Case 4  '認証（更新）
                bChkUser = True
                bChkNO2 = True
                Exit Select
            Case 5  '無効化解除（更新）
                bChkNO = True
                Exit Select
            Case Else
                Exit Select
        End Select


        ' Each failed check focuses the offending control and leaves without setting DialogResult,
        ' so the dialog stays open.
        If bChk2 = True Then
            If TxtData2.Text = "" Then
                TxtData2.Focus()
                Exit Sub
            End If
        End If

        If bChk3 = True Then
            If TxtData3.Text = "" Then
                TxtData3.Focus()
                Exit Sub
            End If
        End If

        If bChk4 = True Then
            ' The trimmed text is written back into the box, so the stored serial never carries
            ' surrounding spaces.
            TxtData4.Text = TxtData4.Text.Trim
            If TxtData4.Text = "" Then
                TxtData4.Focus()
                Exit Sub
            End If
        End If

        If bChk5 = True Then
            If IsDate(TxtData5.Text) = False Then
                TxtData5.Focus()
                Exit Sub
            End If
        End If

        If bChk4a = True Then
            TxtData4a.Text = TxtData4a.Text.Trim
            TxtData4b.Text = TxtData4b.Text.Trim
            Dim strWork As String = TxtData4a.Text + TxtData4b.Text
            ' If both serial parts are blank, the default prefix and number are put back rather
            ' than accepting an empty serial.
            If strWork = "" Then
                TxtData4a.Text = m_strNumPrefix
                TxtData4b.Text = String.Format("{0:000}", m_iLastNum + 1)
                TxtData4a.Focus()
                Exit Sub
            End If
        End If

        If bChkUser = True Then
            TxtUser.Text = TxtUser.Text.Trim
            If TxtUser.Text = "" Then
                TxtUser.Focus()
                Exit Sub
            End If
            ' A user name longer than 20 characters is rejected in the same way as an empty one.
            If TxtUser.TextLength > 20 Then
                TxtUser.Focus()
                Exit Sub
            End If
        End If

        If bChkNO2 = True Then
            ' A start date later than the end date is rejected, and focus goes to the end picker.
            If Date.Parse(DTUseStart.Value) >
                Date.Parse(DTUseEnd.Value) Then
                DTUseEnd.Focus()
                Exit Sub
            End If
        End If

        ' Invalidating or cancelling requires a valid date and a non-empty note.
        If bChkNO = True Then
            If IsDate(TxtNO1.Text) = False Then
                TxtNO1.Focus()
                Exit Sub
            End If
            If TxtNO2.Text = "" Then
                TxtNO2.Focus()
                Exit Sub
            End If

        End If

        m_strID = TxtData1.Text
        m_strMaker = TxtData2.Text
        m_strModel = TxtData3.Text
        If m_iMode = 0 Then
            ' The serial is stored as the prefix followed by the number, for example "AB" and
            ' "042" give "AB042".
            m_strNum = TxtData4a.Text + TxtData4b.Text
            Try
                Dim enc As System.Text.Encoding
                enc = System.Text.Encoding.GetEncoding("Shift_JIS")
                Dim iSize = enc.GetByteCount(TxtData4b.Text)
                ' Shift_JIS gives one byte per single-byte character, so equal counts mean the
                ' serial holds no full-width characters. Only then is the typed serial kept in
                ' m_iLastNum, so the next default is one past it. CInt failing on other text is
                ' caught, and m_iLastNum stays as it was.
                If iSize = TxtData4b.Text.Length Then
                    m_iLastNum = CInt(TxtData4b.Text)
                End If
            Catch ex As Exception

            End Try

        Else
            m_strNum = TxtData4.Text
        End If
        m_strPurchase = TxtData5.Text
        If Radio1.Checked = True Then
            m_iType = 0
        Else
            m_iType = 1
        End If
        m_strUser = TxtUser.Text
        ' Use dates are written in a fixed "yyyy/MM/dd HH:mm:ss" pattern rather than the culture
        ' default.
        m_strUseDateS = DTUseStart.Value.ToString("yyyy/MM/dd HH:mm:ss")
        m_strUseDateE = DTUseEnd.Value.ToString("yyyy/MM/dd HH:mm:ss")
        ' Modes 3 and 5 always store the entered date. In other modes the date is only replaced
        ' when one already existed, so an active record stays active.
        If bChkNO = True Then
            m_strInvalid = TxtNO1.Text
        Else
            If m_strInvalid <> "" Then
                m_strInvalid = TxtNO1.Text
            Else
            End If
        End If

        m_strNote = TxtNO2.Text

        ' Rebuilds the flags from the boxes; for example, memory and attest both ticked give 1 + 2
        ' = 3.
        Dim iFunction As Integer = 0
        If ChkMemory.Checked = True Then
            iFunction += 1
        End If
        If ChkAttest.Checked = True Then
            iFunction += 2
        End If
        m_iFunction = iFunction
        m_strLogonUser = TxtLogonUser.Text
        m_strLogonDom = TxtLogonDomain.Text

        ' For update and authentication with a logon user, the parent form checks whether this
        ' user already has a key on another record. With no parent set, bf stays True and no
        ' question is asked.
        Select Case m_iMode
            Case 1, 4
                If m_strLogonUser <> "" Then
                    Dim bf As Boolean = True
                    If IsNothing(m_OyaForm1) = False Then
                        bf = m_OyaForm1.CheckLogonUser(m_strLogonUser, m_strLogonDom, m_strID)
                    ElseIf IsNothing(m_OyaForm2) = False Then
                        bf = m_OyaForm2.CheckLogonUser(m_strLogonUser, m_strLogonDom, m_strID)
                    Else
                    End If
                    ' Answering anything but Yes leaves the dialog open so the logon user can be
                    ' changed.
                    If bf = False Then
                        If wbMessageBox("同じユーザーの認証キーが複数になります。" + vbCrLf + "作成しますか？", g_APPName, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, 2) = Windows.Forms.DialogResult.Yes Then
                        Else
                            Exit Sub
                        End If
                    Else
                    End If
                Else
                End If

        End Select

        ' Setting DialogResult closes the dialog when it is shown modally, and reports success to
        ' whatever opened it.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub TxtData2_TextChanged(sender As Object, e As EventArgs) Handles TxtData2.TextChanged

    End Sub

    Private Sub GroupFunction_Enter(sender As Object, e As EventArgs) Handles GroupFunction.Enter

    End Sub

    ''' <summary>
    ''' Shows the reference window with the shared connection and aligns its top and right edge with
    ''' this form. For example, Left 100 and Width 500 place a 300-wide window at Left 300.
    ''' </summary>
    Private Sub ButtonRef_Click(sender As Object, e As EventArgs) Handles ButtonRef.Click
        Try
            If IsNothing(m_frmJ) Then
                m_frmJ = New FormJ
                m_frmJ.Owner = Me
                m_frmJ.m_cn = Me.m_cn
                m_frmJ.Show()
                m_frmJ.Top = Me.Top
                m_frmJ.Left = Me.Left + Me.Width - m_frmJ.Width
                Exit Sub
            Else
            End If
            ' A window the user closed is disposed, so a new one is built in its place instead of
            ' calling Show on it.
            If m_frmJ.IsDisposed Then
                m_frmJ = New FormJ
                m_frmJ.Owner = Me
                m_frmJ.m_cn = Me.m_cn
                m_frmJ.Show()
                m_frmJ.Top = Me.Top
                m_frmJ.Left = Me.Left + Me.Width - m_frmJ.Width
                Exit Sub
            Else
            End If
            m_frmJ.Show()
            m_frmJ.Top = Me.Top
            m_frmJ.Left = Me.Left + Me.Width - m_frmJ.Width
        Catch ex As Exception
            ' Any failure above falls back to building a fresh window; a second failure is
            ' ignored, so the button does nothing.
            Try
                m_frmJ = New FormJ
                m_frmJ.Owner = Me
                m_frmJ.m_cn = Me.m_cn
                m_frmJ.Show()
                m_frmJ.Top = Me.Top
                m_frmJ.Left = Me.Left + Me.Width - m_frmJ.Width
            Catch ex2 As Exception

            End Try

        End Try
    End Sub
End Class

' Custom message box that stands in for MessageBox with its own icons, Japanese button captions
' and a window sized to fit the text. The constructor only stores the icon, button set, title and
' message, and Load turns them into the caption, label, picture and up to three buttons before
' sizing and positioning the window. Shown fixes the border and focuses the default button chosen
' by m_iDefButton, which the caller must set before ShowDialog. Each click handler maps its button
' to a DialogResult for the current button set and sets m_bClose, which FormClosing reads to tell
' a button close from any other close.
Imports System.Windows.Forms
Public Class FormMsg
    ''' <summary>
    ''' Load copies these onto the controls once; m_iButton is also read again on every click and
    ''' every close, so it must keep the value Load laid the buttons out for.
    ''' </summary>
    Public m_strMsg As String = ""
    Public m_strTitle As String = ""
    ''' <summary>
    ''' Holds a MessageBoxButtons value as a plain integer, compared against the enum members in
    ''' every Select Case below; m_iIcon does the same for MessageBoxIcon.
    ''' </summary>
    Public m_iButton As Int32 = 0
    Public m_iIcon As Int32 = 0
    ''' <summary>
    ''' 1-based position of the button to focus, counted in MessageBox order (for AbortRetryIgnore:
    ''' 1 Abort, 2 Retry, 3 Ignore); only Shown reads it, and any value other than 2 or 3, including
    ''' 0, picks the first button.
    ''' </summary>
    Public m_iDefButton As Int32 = 1
    ''' <summary>
    ''' Only the three click handlers set this, so FormClosing sees False for the close box, Alt+F4
    ''' and any other close.
    ''' </summary>
    Private m_bClose As Boolean = False
    ''' <summary>
    ''' Only stores the arguments; no control shows them until Load runs.
    ''' </summary>
    Public Sub New(ByVal icon As System.Windows.Forms.MessageBoxIcon, button As System.Windows.Forms.MessageBoxButtons, title As String, msg As String)
        ' この呼び出しはデザイナーで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        Me.m_strMsg = msg
        Me.m_strTitle = title
        Me.m_iButton = button
        Me.m_iIcon = icon
    End Sub
    ''' <summary>
    ''' A close not started by a button is let through in OK mode with result OK; otherwise a user
    ''' close is refused only when there is no CancelButton, which Load leaves unset for
    ''' AbortRetryIgnore and YesNo, so those dialogs can only be left through a button. Closes for
    ''' other reasons are never cancelled here.
    ''' </summary>
    Private Sub FormMsg_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        '閉じるボタンを押されたとき、
        If Not m_bClose Then
            '無視する
            If Me.m_iButton = MessageBoxButtons.OK Then
                Me.DialogResult = DialogResult.OK
                Exit Sub
            End If

            Dim form As Form = DirectCast(sender, Form)

            If form.CancelButton Is Nothing Then
                If e.CloseReason = CloseReason.UserClosing Then
                    e.Cancel = True
                    Exit Sub
                End If
            End If
        End If
    End Sub
    Private Sub FormMsg_Load(sender As Object, e As EventArgs) Handles Me.Load

        Me.Text = Me.m_strTitle
        Me.Label1.Text = Me.m_strMsg

        ' Stays Nothing for None or any other icon value, so the picture box is cleared.
        Dim imgIcon As Image = Nothing
        Select Case Me.m_iIcon
            Case System.Windows.Forms.MessageBoxIcon.Error
                imgIcon = My.Resources.imgIconError
            Case System.Windows.Forms.MessageBoxIcon.Exclamation
                imgIcon = My.Resources.imgIconWarning
            Case System.Windows.Forms.MessageBoxIcon.Information
                imgIcon = My.Resources.imgIconInformation
            Case System.Windows.Forms.MessageBoxIcon.Question
                imgIcon = My.Resources.imgIconQuestion
            Case Else
        End Select
        Me.PictureBox1.Image = imgIcon

        ' Button1 always carries the cancelling or negative choice (Ignore, OK, Cancel or No) and
        ' is made CancelButton where the set has one, so Escape clicks it; Button2 and Button3
        ' take the remaining choices and unused ones are hidden.
        Select Case Me.m_iButton
            Case System.Windows.Forms.MessageBoxButtons.AbortRetryIgnore
                With Me.Button1
                    .Visible = True
                    .Text = "無視(&I)"
                End With
                With Me.Button2
                    .Visible = True
                    .Text = "再試行(&R)"
                End With
                With Me.Button3
                    .Visible = True
                    .Text = "中止(&A)"
                End With
                Me.CancelButton = Nothing
            Case System.Windows.Forms.MessageBoxButtons.OK
                With Me.Button1
                    .Visible = True
                    .Text = "OK"
                End With
                With Me.Button2
                    .Visible = False
                End With
                With Me.Button3
                    .Visible = False
                End With
                Me.CancelButton = Button1
            Case System.Windows.Forms.MessageBoxButtons.OKCancel
                With Me.Button1
                    .Visible = True
                    .Text = "キャンセル"
                End With
                With Me.Button2
                    .Visible = True
                    .Text = "OK"
                End With
                With Me.Button3
                    .Visible = False
                    .Text = ""
                End With
                Me.CancelButton = Button1
            Case System.Windows.Forms.MessageBoxButtons.RetryCancel
                With Me.Button1
                    .Visible = True
                    .Text = "キャンセル"
                End With
                With Me.Button2
                    .Visible = True
                    .Text = "再試行(&R)"
                End With
                With Me.Button3
                    .Visible = False
                    .Text = ""
                End With
                Me.CancelButton = Button1
            Case System.Windows.Forms.MessageBoxButtons.YesNo
                With Me.Button1
                    .Visible = True
                    .Text = "いいえ(&N)"
                End With
                With Me.Button2
                    .Visible = True
                    .Text = "はい(&Y)"
                End With
                With Me.Button3
                    .Visible = False
                    .Text = ""
                End With
                Me.CancelButton = Nothing
            Case System.Windows.Forms.MessageBoxButtons.YesNoCancel
                With Me.Button1
                    .Visible = True
                    .Text = "キャンセル"
                End With
                With Me.Button2
                    .Visible = True
                    .Text = "いいえ(&N)"
                End With
                With Me.Button3
                    .Visible = True
                    .Text = "はい(&Y)"
                End With
                Me.CancelButton = Button1
        End Select

        ' Captured before any resizing, so both loops compare against the text's own size rather
        ' than the label's changing size.
        Dim preferredWidth As Int32 = Label1.PreferredWidth
        Dim width As Int32 = Label1.Width
        Dim preferredHeight As Int32 = Label1.PreferredHeight
        Dim height As Int32 = Label1.Height

        'ラベルの幅が350～1500の間で適当なサイズに決める
        Dim lng_W As Int32 = 350
        ' Widens the form in 10-pixel steps until the label, which must resize with the form, is
        ' wider than the text; e.g. with a label 120 pixels narrower than the form and text 500
        ' wide, 620 gives a label of 500, not enough, and 630 gives 510 and stops. Text that never
        ' fits leaves the form at 1500.
        Do
            Me.Size = New Size(lng_W, Me.Size.Height)
            If preferredWidth < Me.Label1.Width Then
                Exit Do
            End If
            lng_W += 10
        Loop While lng_W <= 1500
        'ラベルの高さが160～570の間で適当なサイズに決める
        Dim lng_H As Int32 = 160
        ' Same search for the height, 160 to 570 in steps of 10, against the height captured
        ' before resizing; taller text leaves the form at 570.
        Do
            Me.Size = New Size(Me.Size.Width, lng_H)
            If preferredHeight < Me.Label1.Height Then
                Exit Do
            End If
            lng_H += 10
        Loop While lng_H <= 570
        ' 横幅
        Dim scr_W As Integer = Screen.GetBounds(Me).Right
        ' Shift left by the overflow so the right edge meets the screen's right edge; e.g. width
        ' 600 at X 1500 on a 1920-wide screen at X 0 moves to X 1320.
        If (Me.Size.Width + Me.Location.X > scr_W) Then
            Dim over As Integer = Me.Size.Width + Me.Location.X - scr_W
            Me.Location = New Point(Me.Location.X - over, Me.Location.Y)
        End If

        ' 縦幅
        Dim scr_H As Integer = Screen.GetBounds(Me).Bottom
        ' Same clamp for the bottom edge; both shifts only move the window up or left from
        ' wherever it stands during Load.
        If (Me.Size.Height + Me.Location.Y > scr_H) Then
            Dim over As Integer = Me.Size.Height + Me.Location.Y - scr_H
            Me.Location = New Point(Me.Location.X, Me.Location.Y - over)
        End If
    End Sub
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' Set first: Mono closes the dialog as soon as DialogResult is set, and FormClosing
        ' would cancel that close while m_bClose is False.
        Me.m_bClose = True
        ' Result for Button1 in each mode, matching its caption from Load, e.g. YesNo gives No.
        Select Case Me.m_iButton
            Case System.Windows.Forms.MessageBoxButtons.AbortRetryIgnore
                Me.DialogResult = DialogResult.Ignore
            Case System.Windows.Forms.MessageBoxButtons.OK
                Me.DialogResult = DialogResult.OK
            Case System.Windows.Forms.MessageBoxButtons.OKCancel
                Me.DialogResult = DialogResult.Cancel
            Case System.Windows.Forms.MessageBoxButtons.RetryCancel
                Me.DialogResult = DialogResult.Cancel
            Case System.Windows.Forms.MessageBoxButtons.YesNo
                Me.DialogResult = DialogResult.No
            Case System.Windows.Forms.MessageBoxButtons.YesNoCancel
                Me.DialogResult = DialogResult.Cancel
        End Select
        Me.Close()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        ' Set first: Mono closes the dialog as soon as DialogResult is set, and FormClosing
        ' would cancel that close while m_bClose is False.
        Me.m_bClose = True
        ' The OK case is empty and Visual Basic cases never fall through, so no result is set
        ' there; Button2 is hidden in that mode.
        Select Case Me.m_iButton
            Case System.Windows.Forms.MessageBoxButtons.AbortRetryIgnore
                Me.DialogResult = DialogResult.Retry
            Case System.Windows.Forms.MessageBoxButtons.OK
            Case System.Windows.Forms.MessageBoxButtons.OKCancel
                Me.DialogResult = DialogResult.OK
            Case System.Windows.Forms.MessageBoxButtons.RetryCancel
                Me.DialogResult = DialogResult.Retry
            Case System.Windows.Forms.MessageBoxButtons.YesNo
                Me.DialogResult = DialogResult.Yes
            Case System.Windows.Forms.MessageBoxButtons.YesNoCancel
                Me.DialogResult = DialogResult.No
        End Select
        Me.Close()
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        ' Set first: Mono closes the dialog as soon as DialogResult is set, and FormClosing
        ' would cancel that close while m_bClose is False.
        Me.m_bClose = True
        ' Only AbortRetryIgnore (Abort) and YesNoCancel (Yes) set a result; the four empty cases
        ' do nothing because Visual Basic cases never fall through, and Button3 is hidden in those
        ' modes.
        Select Case Me.m_iButton
            Case System.Windows.Forms.MessageBoxButtons.AbortRetryIgnore
                Me.DialogResult = DialogResult.Abort
            Case System.Windows.Forms.MessageBoxButtons.OK
            Case System.Windows.Forms.MessageBoxButtons.OKCancel
            Case System.Windows.Forms.MessageBoxButtons.RetryCancel
            Case System.Windows.Forms.MessageBoxButtons.YesNo
            Case System.Windows.Forms.MessageBoxButtons.YesNoCancel
                Me.DialogResult = DialogResult.Yes
        End Select
        Me.Close()
    End Sub

    Private Sub FormMsg_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        'サイズ変更不可にする
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        '既定のボタンを設定する
        Select Case Me.m_iButton
            Case System.Windows.Forms.MessageBoxButtons.AbortRetryIgnore
                Select Case Me.m_iDefButton
                    Case 2
                        Me.Button2.Focus()
                    Case 3
                        Me.Button1.Focus()
                    Case Else
                        Me.Button3.Focus()
                End Select
            Case System.Windows.Forms.MessageBoxButtons.OK
                Me.Button1.Focus()
            Case System.Windows.Forms.MessageBoxButtons.OKCancel
                Select Case Me.m_iDefButton
                    Case 2
                        Me.Button1.Focus()
                    Case Else
                        Me.Button2.Focus()
                End Select
            Case System.Windows.Forms.MessageBoxButtons.RetryCancel
                Select Case Me.m_iDefButton
                    Case 2
                        Me.Button1.Focus()
                    Case Else
                        Me.Button2.Focus()
                End Select
            Case System.Windows.Forms.MessageBoxButtons.YesNo
                Select Case Me.m_iDefButton
                    Case 2
                        Me.Button1.Focus()
                    Case Else
                        Me.Button2.Focus()
                End Select
            Case System.Windows.Forms.MessageBoxButtons.YesNoCancel
                Select Case Me.m_iDefButton
                    Case 2
                        Me.Button2.Focus()
                    Case 3
                        Me.Button1.Focus()
                    Case Else
                        Me.Button3.Focus()
                End Select

        End Select
    End Sub
End Class

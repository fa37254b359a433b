<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form4
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TxtData1 = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.GroupUSB = New System.Windows.Forms.GroupBox()
        Me.Radio2 = New System.Windows.Forms.RadioButton()
        Me.Radio1 = New System.Windows.Forms.RadioButton()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TxtData2 = New System.Windows.Forms.TextBox()
        Me.TxtData3 = New System.Windows.Forms.TextBox()
        Me.TxtData4 = New System.Windows.Forms.TextBox()
        Me.TxtUser = New System.Windows.Forms.TextBox()
        Me.ButtonOK = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.GroupNO = New System.Windows.Forms.GroupBox()
        Me.TxtNO1 = New System.Windows.Forms.MaskedTextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.TxtNO2 = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.TxtData5 = New System.Windows.Forms.MaskedTextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.GroupOK = New System.Windows.Forms.GroupBox()
        Me.DTUseEnd = New System.Windows.Forms.DateTimePicker()
        Me.DTUseStart = New System.Windows.Forms.DateTimePicker()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.GroupFunction = New System.Windows.Forms.GroupBox()
        Me.ChkAttest = New System.Windows.Forms.CheckBox()
        Me.GroupLogon = New System.Windows.Forms.GroupBox()
        Me.TxtLogonDomain = New System.Windows.Forms.TextBox()
        Me.TxtLogonUser = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.ChkMemory = New System.Windows.Forms.CheckBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.TxtData4b = New System.Windows.Forms.TextBox()
        Me.TxtData4a = New System.Windows.Forms.TextBox()
        Me.ButtonRef = New System.Windows.Forms.Button()
        Me.GroupUSB.SuspendLayout()
        Me.GroupNO.SuspendLayout()
        Me.GroupOK.SuspendLayout()
        Me.GroupFunction.SuspendLayout()
        Me.GroupLogon.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 440)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(16, 12)
        Me.Label1.TabIndex = 20
        Me.Label1.Text = "ID"
        '
        'TxtData1
        '
        Me.TxtData1.Location = New System.Drawing.Point(34, 437)
        Me.TxtData1.Name = "TxtData1"
        Me.TxtData1.ReadOnly = True
        Me.TxtData1.Size = New System.Drawing.Size(256, 19)
        Me.TxtData1.TabIndex = 21
        Me.TxtData1.TabStop = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(7, 52)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(48, 12)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "メーカー："
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(8, 79)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(35, 12)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "型番："
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(8, 106)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(59, 12)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "管理番号："
        '
        'GroupUSB
        '
        Me.GroupUSB.Controls.Add(Me.Radio2)
        Me.GroupUSB.Controls.Add(Me.Radio1)
        Me.GroupUSB.Location = New System.Drawing.Point(82, 123)
        Me.GroupUSB.Name = "GroupUSB"
        Me.GroupUSB.Size = New System.Drawing.Size(198, 31)
        Me.GroupUSB.TabIndex = 9
        Me.GroupUSB.TabStop = False
        Me.ToolTip1.SetToolTip(Me.GroupUSB, "USBメモリの所有者を選択します")
        '
        'Radio2
        '
        Me.Radio2.AutoSize = True
        Me.Radio2.Location = New System.Drawing.Point(93, 10)
        Me.Radio2.Name = "Radio2"
        Me.Radio2.Size = New System.Drawing.Size(47, 16)
        Me.Radio2.TabIndex = 1
        Me.Radio2.TabStop = True
        Me.Radio2.Text = "個人"
        Me.ToolTip1.SetToolTip(Me.Radio2, "個人のUSBメモリを使用する場合")
        Me.Radio2.UseVisualStyleBackColor = True
        '
        'Radio1
        '
        Me.Radio1.AutoSize = True
        Me.Radio1.Location = New System.Drawing.Point(19, 10)
        Me.Radio1.Name = "Radio1"
        Me.Radio1.Size = New System.Drawing.Size(47, 16)
        Me.Radio1.TabIndex = 0
        Me.Radio1.TabStop = True
        Me.Radio1.Text = "貸与"
        Me.ToolTip1.SetToolTip(Me.Radio1, "USBメモリを貸与する（される）場合")
        Me.Radio1.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(8, 162)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(47, 12)
        Me.Label6.TabIndex = 10
        Me.Label6.Text = "使用者："
        '
        'TxtData2
        '
        Me.TxtData2.Location = New System.Drawing.Point(82, 49)
        Me.TxtData2.MaxLength = 100
        Me.TxtData2.Name = "TxtData2"
        Me.TxtData2.Size = New System.Drawing.Size(198, 19)
        Me.TxtData2.TabIndex = 3
        Me.ToolTip1.SetToolTip(Me.TxtData2, "USBメモリのメーカー名を入力します")
        '
        'TxtData3
        '
        Me.TxtData3.Location = New System.Drawing.Point(82, 76)
        Me.TxtData3.MaxLength = 100
        Me.TxtData3.Name = "TxtData3"
        Me.TxtData3.Size = New System.Drawing.Size(198, 19)
        Me.TxtData3.TabIndex = 5
        Me.ToolTip1.SetToolTip(Me.TxtData3, "USBメモリの型番を入力します")
        '
        'TxtData4
        '
        Me.TxtData4.Location = New System.Drawing.Point(82, 1030)
        Me.TxtData4.MaxLength = 100
        Me.TxtData4.Name = "TxtData4"
        Me.TxtData4.Size = New System.Drawing.Size(198, 19)
        Me.TxtData4.TabIndex = 7
        Me.ToolTip1.SetToolTip(Me.TxtData4, "USBメモリを管理しやすい番号を付けてください")
        '
        'TxtUser
        '
        Me.TxtUser.Location = New System.Drawing.Point(82, 159)
        Me.TxtUser.MaxLength = 20
        Me.TxtUser.Name = "TxtUser"
        Me.TxtUser.Size = New System.Drawing.Size(198, 19)
        Me.TxtUser.TabIndex = 11
        Me.ToolTip1.SetToolTip(Me.TxtUser, "USBメモリを使用する人の氏名を入力します")
        '
        'ButtonOK
        '
        Me.ButtonOK.Location = New System.Drawing.Point(382, 351)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(83, 35)
        Me.ButtonOK.TabIndex = 3
        Me.ButtonOK.Text = "OK"
        Me.ButtonOK.UseVisualStyleBackColor = True
        '
        'ButtonCancel
        '
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Location = New System.Drawing.Point(492, 351)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(83, 35)
        Me.ButtonCancel.TabIndex = 4
        Me.ButtonCancel.Text = "キャンセル"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(7, 27)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(59, 12)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "無効化日："
        '
        'GroupNO
        '
        Me.GroupNO.Controls.Add(Me.TxtNO1)
        Me.GroupNO.Controls.Add(Me.Label7)
        Me.GroupNO.Controls.Add(Me.TxtNO2)
        Me.GroupNO.Controls.Add(Me.Label5)
        Me.GroupNO.Location = New System.Drawing.Point(19, 231)
        Me.GroupNO.Name = "GroupNO"
        Me.GroupNO.Size = New System.Drawing.Size(298, 144)
        Me.GroupNO.TabIndex = 2
        Me.GroupNO.TabStop = False
        Me.GroupNO.Text = "無効化"
        Me.ToolTip1.SetToolTip(Me.GroupNO, "USBメモリを無効化（使用できないように）した理由を入力します")
        '
        'TxtNO1
        '
        Me.TxtNO1.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.TxtNO1.Location = New System.Drawing.Point(82, 24)
        Me.TxtNO1.Mask = "0000/00/00"
        Me.TxtNO1.Name = "TxtNO1"
        Me.TxtNO1.Size = New System.Drawing.Size(70, 19)
        Me.TxtNO1.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.TxtNO1, "無効化した日付を入力します")
        Me.TxtNO1.ValidatingType = GetType(Date)
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(7, 52)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(35, 12)
        Me.Label7.TabIndex = 2
        Me.Label7.Text = "理由："
        '
        'TxtNO2
        '
        Me.TxtNO2.Location = New System.Drawing.Point(82, 52)
        Me.TxtNO2.MaxLength = 200
        Me.TxtNO2.Multiline = True
        Me.TxtNO2.Name = "TxtNO2"
        Me.TxtNO2.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TxtNO2.Size = New System.Drawing.Size(198, 84)
        Me.TxtNO2.TabIndex = 3
        Me.ToolTip1.SetToolTip(Me.TxtNO2, "無効化した理由を入力します")
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(8, 25)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(47, 12)
        Me.Label8.TabIndex = 0
        Me.Label8.Text = "購入日："
        '
        'TxtData5
        '
        Me.TxtData5.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.TxtData5.Location = New System.Drawing.Point(82, 22)
        Me.TxtData5.Mask = "0000/00/00"
        Me.TxtData5.Name = "TxtData5"
        Me.TxtData5.Size = New System.Drawing.Size(70, 19)
        Me.TxtData5.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.TxtData5, "購入日 または 登録日を入力します")
        Me.TxtData5.ValidatingType = GetType(Date)
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(8, 135)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(47, 12)
        Me.Label9.TabIndex = 8
        Me.Label9.Text = "所有者："
        '
        'GroupOK
        '
        Me.GroupOK.Controls.Add(Me.DTUseEnd)
        Me.GroupOK.Controls.Add(Me.DTUseStart)
        Me.GroupOK.Controls.Add(Me.Label11)
        Me.GroupOK.Controls.Add(Me.Label10)
        Me.GroupOK.Location = New System.Drawing.Point(332, 231)
        Me.GroupOK.Name = "GroupOK"
        Me.GroupOK.Size = New System.Drawing.Size(281, 80)
        Me.GroupOK.TabIndex = 4
        Me.GroupOK.TabStop = False
        Me.GroupOK.Text = "使用可能期間"
        Me.ToolTip1.SetToolTip(Me.GroupOK, "USBメモリが使用できる期間を入力します")
        '
        'DTUseEnd
        '
        Me.DTUseEnd.CustomFormat = "yyyy/MM/dd HH:mm:ss"
        Me.DTUseEnd.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.DTUseEnd.Location = New System.Drawing.Point(42, 49)
        Me.DTUseEnd.Name = "DTUseEnd"
        Me.DTUseEnd.Size = New System.Drawing.Size(156, 19)
        Me.DTUseEnd.TabIndex = 2
        '
        'DTUseStart
        '
        Me.DTUseStart.CustomFormat = "yyyy/MM/dd HH:mm:ss"
        Me.DTUseStart.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.DTUseStart.Location = New System.Drawing.Point(42, 22)
        Me.DTUseStart.Name = "DTUseStart"
        Me.DTUseStart.Size = New System.Drawing.Size(156, 19)
        Me.DTUseStart.TabIndex = 0
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(204, 50)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(24, 12)
        Me.Label11.TabIndex = 3
        Me.Label11.Text = "まで"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(204, 24)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(23, 12)
        Me.Label10.TabIndex = 1
        Me.Label10.Text = "から"
        '
        'GroupFunction
        '
        Me.GroupFunction.Controls.Add(Me.ChkAttest)
        Me.GroupFunction.Controls.Add(Me.GroupLogon)
        Me.GroupFunction.Controls.Add(Me.ChkMemory)
        Me.GroupFunction.Location = New System.Drawing.Point(332, 12)
        Me.GroupFunction.Name = "GroupFunction"
        Me.GroupFunction.Size = New System.Drawing.Size(281, 54)
        Me.GroupFunction.TabIndex = 1
        Me.GroupFunction.TabStop = False
        Me.GroupFunction.Text = "USBメモリの持つ機能"
        Me.ToolTip1.SetToolTip(Me.GroupFunction, "USBメモリが持つ機能を指定します")
        '
        'ChkAttest
        '
        Me.ChkAttest.AutoSize = True
        Me.ChkAttest.Location = New System.Drawing.Point(18, 75)
        Me.ChkAttest.Name = "ChkAttest"
        Me.ChkAttest.Size = New System.Drawing.Size(84, 16)
        Me.ChkAttest.TabIndex = 3
        Me.ChkAttest.Text = "ログオン認証"
        Me.ToolTip1.SetToolTip(Me.ChkAttest, "ログオン認証機能を持たせる")
        Me.ChkAttest.UseVisualStyleBackColor = True
        '
        'GroupLogon
        '
        Me.GroupLogon.Controls.Add(Me.TxtLogonDomain)
        Me.GroupLogon.Controls.Add(Me.TxtLogonUser)
        Me.GroupLogon.Controls.Add(Me.Label13)
        Me.GroupLogon.Controls.Add(Me.Label12)
        Me.GroupLogon.Location = New System.Drawing.Point(27, 97)
        Me.GroupLogon.Name = "GroupLogon"
        Me.GroupLogon.Size = New System.Drawing.Size(236, 74)
        Me.GroupLogon.TabIndex = 4
        Me.GroupLogon.TabStop = False
        Me.GroupLogon.Text = "ログオン情報"
        Me.ToolTip1.SetToolTip(Me.GroupLogon, "ログオン認証に使用する情報を入力します")
        '
        'TxtLogonDomain
        '
        Me.TxtLogonDomain.Location = New System.Drawing.Point(98, 45)
        Me.TxtLogonDomain.MaxLength = 100
        Me.TxtLogonDomain.Name = "TxtLogonDomain"
        Me.TxtLogonDomain.Size = New System.Drawing.Size(122, 19)
        Me.TxtLogonDomain.TabIndex = 3
        Me.ToolTip1.SetToolTip(Me.TxtLogonDomain, "ログオン先を入力します（空白は自分のパソコンになります）")
        '
        'TxtLogonUser
        '
        Me.TxtLogonUser.Location = New System.Drawing.Point(98, 20)
        Me.TxtLogonUser.MaxLength = 100
        Me.TxtLogonUser.Name = "TxtLogonUser"
        Me.TxtLogonUser.Size = New System.Drawing.Size(121, 19)
        Me.TxtLogonUser.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.TxtLogonUser, "ログオンユーザー名を入力します")
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(29, 48)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(58, 12)
        Me.Label13.TabIndex = 2
        Me.Label13.Text = "ドメイン名："
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(29, 23)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(63, 12)
        Me.Label12.TabIndex = 0
        Me.Label12.Text = "ユーザー名："
        '
        'ChkMemory
        '
        Me.ChkMemory.AutoSize = True
        Me.ChkMemory.Location = New System.Drawing.Point(18, 24)
        Me.ChkMemory.Name = "ChkMemory"
        Me.ChkMemory.Size = New System.Drawing.Size(84, 16)
        Me.ChkMemory.TabIndex = 0
        Me.ChkMemory.Text = "暗号化メモリ"
        Me.ToolTip1.SetToolTip(Me.ChkMemory, "暗号化メモリ機能を持たせる")
        Me.ChkMemory.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.TxtData4b)
        Me.GroupBox2.Controls.Add(Me.TxtData4a)
        Me.GroupBox2.Controls.Add(Me.ButtonRef)
        Me.GroupBox2.Controls.Add(Me.Label8)
        Me.GroupBox2.Controls.Add(Me.TxtData5)
        Me.GroupBox2.Controls.Add(Me.TxtData4)
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Controls.Add(Me.Label9)
        Me.GroupBox2.Controls.Add(Me.TxtData2)
        Me.GroupBox2.Controls.Add(Me.TxtData3)
        Me.GroupBox2.Controls.Add(Me.TxtUser)
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.GroupBox2.Controls.Add(Me.GroupUSB)
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Location = New System.Drawing.Point(19, 12)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(298, 190)
        Me.GroupBox2.TabIndex = 0
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "USBメモリ情報"
        Me.ToolTip1.SetToolTip(Me.GroupBox2, "USBメモリに関する情報を入力します")
        '
        'TxtData4b
        '
        Me.TxtData4b.Location = New System.Drawing.Point(186, 103)
        Me.TxtData4b.MaxLength = 8
        Me.TxtData4b.Name = "TxtData4b"
        Me.TxtData4b.Size = New System.Drawing.Size(93, 19)
        Me.TxtData4b.TabIndex = 14
        '
        'TxtData4a
        '
        Me.TxtData4a.Location = New System.Drawing.Point(82, 103)
        Me.TxtData4a.MaxLength = 90
        Me.TxtData4a.Name = "TxtData4a"
        Me.TxtData4a.Size = New System.Drawing.Size(98, 19)
        Me.TxtData4a.TabIndex = 13
        Me.TxtData4a.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'ButtonRef
        '
        Me.ButtonRef.Location = New System.Drawing.Point(175, 17)
        Me.ButtonRef.Name = "ButtonRef"
        Me.ButtonRef.Size = New System.Drawing.Size(104, 23)
        Me.ButtonRef.TabIndex = 12
        Me.ButtonRef.Text = "登録情報参照"
        Me.ButtonRef.UseVisualStyleBackColor = True
        '
        'Form4
        '
        Me.AcceptButton = Me.ButtonOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(630, 398)
        Me.ControlBox = False
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupOK)
        Me.Controls.Add(Me.GroupFunction)
        Me.Controls.Add(Me.GroupNO)
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.ButtonOK)
        Me.Controls.Add(Me.TxtData1)
        Me.Controls.Add(Me.Label1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form4"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "USBメモリ情報"
        Me.GroupUSB.ResumeLayout(False)
        Me.GroupUSB.PerformLayout()
        Me.GroupNO.ResumeLayout(False)
        Me.GroupNO.PerformLayout()
        Me.GroupOK.ResumeLayout(False)
        Me.GroupOK.PerformLayout()
        Me.GroupFunction.ResumeLayout(False)
        Me.GroupFunction.PerformLayout()
        Me.GroupLogon.ResumeLayout(False)
        Me.GroupLogon.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TxtData1 As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents GroupUSB As System.Windows.Forms.GroupBox
    Friend WithEvents Radio2 As System.Windows.Forms.RadioButton
    Friend WithEvents Radio1 As System.Windows.Forms.RadioButton
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents TxtData2 As System.Windows.Forms.TextBox
    Friend WithEvents TxtData3 As System.Windows.Forms.TextBox
    Friend WithEvents TxtData4 As System.Windows.Forms.TextBox
    Friend WithEvents TxtUser As System.Windows.Forms.TextBox
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents GroupNO As System.Windows.Forms.GroupBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents TxtNO2 As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents TxtData5 As System.Windows.Forms.MaskedTextBox
    Friend WithEvents TxtNO1 As System.Windows.Forms.MaskedTextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents GroupOK As System.Windows.Forms.GroupBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents GroupFunction As System.Windows.Forms.GroupBox
    Friend WithEvents ChkMemory As System.Windows.Forms.CheckBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents DTUseEnd As System.Windows.Forms.DateTimePicker
    Friend WithEvents DTUseStart As System.Windows.Forms.DateTimePicker
    Friend WithEvents ChkAttest As System.Windows.Forms.CheckBox
    Friend WithEvents GroupLogon As System.Windows.Forms.GroupBox
    Friend WithEvents TxtLogonDomain As System.Windows.Forms.TextBox
    Friend WithEvents TxtLogonUser As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents ButtonRef As System.Windows.Forms.Button
    Friend WithEvents TxtData4b As System.Windows.Forms.TextBox
    Friend WithEvents TxtData4a As System.Windows.Forms.TextBox
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form6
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

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ButtonOK = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.ListView1 = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.RadioButton2 = New System.Windows.Forms.RadioButton()
        Me.RadioButton1 = New System.Windows.Forms.RadioButton()
        Me.TxtFile = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.TxtPC = New System.Windows.Forms.TextBox()
        Me.ChkOp1 = New System.Windows.Forms.CheckBox()
        Me.ChkOp2 = New System.Windows.Forms.CheckBox()
        Me.ChkOp3 = New System.Windows.Forms.CheckBox()
        Me.TxtUser = New System.Windows.Forms.TextBox()
        Me.ChkOp4 = New System.Windows.Forms.CheckBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.DTEnd = New System.Windows.Forms.DateTimePicker()
        Me.DTStart = New System.Windows.Forms.DateTimePicker()
        Me.CmbGroup = New System.Windows.Forms.ComboBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'ButtonOK
        '
        Me.ButtonOK.Location = New System.Drawing.Point(81, 261)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(83, 35)
        Me.ButtonOK.TabIndex = 18
        Me.ButtonOK.Text = "開始"
        Me.ButtonOK.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(305, 25)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(24, 12)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "まで"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(195, 25)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(23, 12)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "から"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.ListView1)
        Me.GroupBox2.Controls.Add(Me.RadioButton2)
        Me.GroupBox2.Controls.Add(Me.RadioButton1)
        Me.GroupBox2.Location = New System.Drawing.Point(429, 116)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(425, 296)
        Me.GroupBox2.TabIndex = 3
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "USBメモリ"
        '
        'ListView1
        '
        Me.ListView1.CheckBoxes = True
        Me.ListView1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3, Me.ColumnHeader4})
        Me.ListView1.Location = New System.Drawing.Point(23, 67)
        Me.ListView1.Name = "ListView1"
        Me.ListView1.Size = New System.Drawing.Size(270, 180)
        Me.ListView1.TabIndex = 5
        Me.ListView1.UseCompatibleStateImageBehavior = False
        Me.ListView1.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "メーカー"
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "型番"
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "S/N"
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.Text = "使用者"
        '
        'RadioButton2
        '
        Me.RadioButton2.AutoSize = True
        Me.RadioButton2.Location = New System.Drawing.Point(96, 28)
        Me.RadioButton2.Name = "RadioButton2"
        Me.RadioButton2.Size = New System.Drawing.Size(47, 16)
        Me.RadioButton2.TabIndex = 4
        Me.RadioButton2.TabStop = True
        Me.RadioButton2.Text = "選択"
        Me.RadioButton2.UseVisualStyleBackColor = True
        '
        'RadioButton1
        '
        Me.RadioButton1.AutoSize = True
        Me.RadioButton1.Location = New System.Drawing.Point(25, 28)
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.Size = New System.Drawing.Size(44, 16)
        Me.RadioButton1.TabIndex = 3
        Me.RadioButton1.TabStop = True
        Me.RadioButton1.Text = "全て"
        Me.RadioButton1.UseVisualStyleBackColor = True
        '
        'TxtFile
        '
        Me.TxtFile.Location = New System.Drawing.Point(112, 53)
        Me.TxtFile.MaxLength = 100
        Me.TxtFile.Name = "TxtFile"
        Me.TxtFile.Size = New System.Drawing.Size(200, 19)
        Me.TxtFile.TabIndex = 6
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(26, 56)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(57, 12)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "ファイル名："
        '
        'ButtonCancel
        '
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Location = New System.Drawing.Point(182, 261)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(83, 35)
        Me.ButtonCancel.TabIndex = 19
        Me.ButtonCancel.Text = "キャンセル"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(26, 25)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(35, 12)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "期間："
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(26, 91)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(35, 12)
        Me.Label6.TabIndex = 7
        Me.Label6.Text = "操作："
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(26, 159)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(47, 12)
        Me.Label7.TabIndex = 12
        Me.Label7.Text = "使用者："
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(26, 191)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(85, 12)
        Me.Label8.TabIndex = 14
        Me.Label8.Text = "コンピューター名："
        '
        'TxtPC
        '
        Me.TxtPC.Location = New System.Drawing.Point(112, 188)
        Me.TxtPC.MaxLength = 100
        Me.TxtPC.Name = "TxtPC"
        Me.TxtPC.Size = New System.Drawing.Size(200, 19)
        Me.TxtPC.TabIndex = 15
        '
        'ChkOp1
        '
        Me.ChkOp1.AutoSize = True
        Me.ChkOp1.Location = New System.Drawing.Point(218, 87)
        Me.ChkOp1.Name = "ChkOp1"
        Me.ChkOp1.Size = New System.Drawing.Size(71, 16)
        Me.ChkOp1.TabIndex = 8
        Me.ChkOp1.Text = "USB認証"
        Me.ChkOp1.UseVisualStyleBackColor = True
        Me.ChkOp1.Visible = False
        '
        'ChkOp2
        '
        Me.ChkOp2.AutoSize = True
        Me.ChkOp2.Location = New System.Drawing.Point(113, 87)
        Me.ChkOp2.Name = "ChkOp2"
        Me.ChkOp2.Size = New System.Drawing.Size(95, 16)
        Me.ChkOp2.TabIndex = 9
        Me.ChkOp2.Text = "USBメモリ使用"
        Me.ChkOp2.UseVisualStyleBackColor = True
        '
        'ChkOp3
        '
        Me.ChkOp3.AutoSize = True
        Me.ChkOp3.Location = New System.Drawing.Point(113, 109)
        Me.ChkOp3.Name = "ChkOp3"
        Me.ChkOp3.Size = New System.Drawing.Size(82, 16)
        Me.ChkOp3.TabIndex = 10
        Me.ChkOp3.Text = "ファイル操作"
        Me.ChkOp3.UseVisualStyleBackColor = True
        '
        'TxtUser
        '
        Me.TxtUser.Location = New System.Drawing.Point(111, 156)
        Me.TxtUser.MaxLength = 100
        Me.TxtUser.Name = "TxtUser"
        Me.TxtUser.Size = New System.Drawing.Size(200, 19)
        Me.TxtUser.TabIndex = 13
        '
        'ChkOp4
        '
        Me.ChkOp4.AutoSize = True
        Me.ChkOp4.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.ChkOp4.Location = New System.Drawing.Point(113, 131)
        Me.ChkOp4.Name = "ChkOp4"
        Me.ChkOp4.Size = New System.Drawing.Size(86, 16)
        Me.ChkOp4.TabIndex = 11
        Me.ChkOp4.Text = "システム通知"
        Me.ChkOp4.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(30, 363)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(63, 12)
        Me.Label4.TabIndex = 18
        Me.Label4.Text = "ユーザー名："
        Me.Label4.Visible = False
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(113, 360)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(199, 19)
        Me.TextBox1.TabIndex = 19
        Me.TextBox1.Visible = False
        '
        'DTEnd
        '
        Me.DTEnd.CustomFormat = "yyyy/MM/dd"
        Me.DTEnd.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.DTEnd.Location = New System.Drawing.Point(222, 20)
        Me.DTEnd.Name = "DTEnd"
        Me.DTEnd.Size = New System.Drawing.Size(80, 19)
        Me.DTEnd.TabIndex = 3
        '
        'DTStart
        '
        Me.DTStart.CustomFormat = "yyyy/MM/dd"
        Me.DTStart.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.DTStart.Location = New System.Drawing.Point(113, 20)
        Me.DTStart.Name = "DTStart"
        Me.DTStart.Size = New System.Drawing.Size(80, 19)
        Me.DTStart.TabIndex = 1
        '
        'CmbGroup
        '
        Me.CmbGroup.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbGroup.FormattingEnabled = True
        Me.CmbGroup.Location = New System.Drawing.Point(113, 222)
        Me.CmbGroup.Name = "CmbGroup"
        Me.CmbGroup.Size = New System.Drawing.Size(199, 20)
        Me.CmbGroup.TabIndex = 17
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(27, 228)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(49, 12)
        Me.Label9.TabIndex = 16
        Me.Label9.Text = "グループ："
        '
        'Form6
        '
        Me.AcceptButton = Me.ButtonOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(356, 309)
        Me.ControlBox = False
        Me.Controls.Add(Me.CmbGroup)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.DTEnd)
        Me.Controls.Add(Me.DTStart)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.ChkOp4)
        Me.Controls.Add(Me.TxtUser)
        Me.Controls.Add(Me.ChkOp3)
        Me.Controls.Add(Me.ChkOp2)
        Me.Controls.Add(Me.ChkOp1)
        Me.Controls.Add(Me.TxtPC)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.TxtFile)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.ButtonOK)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form6"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "検索条件"
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents RadioButton2 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents TxtFile As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ListView1 As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents TxtPC As System.Windows.Forms.TextBox
    Friend WithEvents ChkOp1 As System.Windows.Forms.CheckBox
    Friend WithEvents ChkOp2 As System.Windows.Forms.CheckBox
    Friend WithEvents ChkOp3 As System.Windows.Forms.CheckBox
    Friend WithEvents TxtUser As System.Windows.Forms.TextBox
    Friend WithEvents ChkOp4 As System.Windows.Forms.CheckBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents DTEnd As System.Windows.Forms.DateTimePicker
    Friend WithEvents DTStart As System.Windows.Forms.DateTimePicker
    Friend WithEvents CmbGroup As System.Windows.Forms.ComboBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
End Class

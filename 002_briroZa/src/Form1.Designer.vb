Partial Class Form1
    Inherits System.Windows.Forms.Form

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim ListViewItem1 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"購入日", ""}, -1)
        Dim ListViewItem2 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"メーカー", ""}, -1)
        Dim ListViewItem3 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"型番", ""}, -1)
        Dim ListViewItem4 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"管理番号", ""}, -1)
        Dim ListViewItem5 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"所有者", ""}, -1)
        Dim ListViewItem6 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"使用者", ""}, -1)
        Dim ListViewItem7 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"機能", ""}, -1)
        Dim ListViewItem8 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"ログオン情報", ""}, -1)
        Dim ListViewItem9 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"使用期間 開始", ""}, -1)
        Dim ListViewItem10 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"使用期間 終了", ""}, -1)
        Dim ListViewGroup1 As System.Windows.Forms.ListViewGroup = New System.Windows.Forms.ListViewGroup("システム", System.Windows.Forms.HorizontalAlignment.Left)
        Dim ListViewGroup2 As System.Windows.Forms.ListViewGroup = New System.Windows.Forms.ListViewGroup("個人用データ", System.Windows.Forms.HorizontalAlignment.Left)
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.ButtonInit = New System.Windows.Forms.Button()
        Me.ButtonLet = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.LblMsg3 = New System.Windows.Forms.Label()
        Me.LblInfo = New System.Windows.Forms.Label()
        Me.ButtonOut = New System.Windows.Forms.Button()
        Me.ComboDrive = New System.Windows.Forms.ComboBox()
        Me.ButtonUser = New System.Windows.Forms.Button()
        Me.ListView3 = New System.Windows.Forms.ListView()
        Me.ColumnHeader6 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader7 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ButtonReturn = New System.Windows.Forms.Button()
        Me.ListView1 = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.変更EToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TxtUSBID = New System.Windows.Forms.TextBox()
        Me.ListView2 = New System.Windows.Forms.ListView()
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader5 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader8 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Process1 = New System.Diagnostics.Process()
        Me.Process2 = New System.Diagnostics.Process()
        Me.ListBox1 = New System.Windows.Forms.ListBox()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.ファイルFToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.参照OToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.閉じるCToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ツールTToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ドライブ情報の更新DToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.使用禁止を解くUToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.個人PC情報PToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.USBメモリ情報の更新ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.解除キー作成ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LblMsg = New System.Windows.Forms.Label()
        Me.LblMsg2 = New System.Windows.Forms.Label()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.GroupBox1.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ButtonInit
        '
        Me.ButtonInit.Location = New System.Drawing.Point(129, 271)
        Me.ButtonInit.Name = "ButtonInit"
        Me.ButtonInit.Size = New System.Drawing.Size(116, 45)
        Me.ButtonInit.TabIndex = 5
        Me.ButtonInit.Text = "USBメモリの初期化"
        Me.ButtonInit.UseVisualStyleBackColor = True
        '
        'ButtonLet
        '
        Me.ButtonLet.Location = New System.Drawing.Point(251, 271)
        Me.ButtonLet.Name = "ButtonLet"
        Me.ButtonLet.Size = New System.Drawing.Size(116, 45)
        Me.ButtonLet.TabIndex = 7
        Me.ButtonLet.Text = "個人PCの使用許可..."
        Me.ButtonLet.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.LblMsg3)
        Me.GroupBox1.Controls.Add(Me.LblInfo)
        Me.GroupBox1.Controls.Add(Me.ButtonOut)
        Me.GroupBox1.Controls.Add(Me.ComboDrive)
        Me.GroupBox1.Controls.Add(Me.ButtonUser)
        Me.GroupBox1.Controls.Add(Me.ListView3)
        Me.GroupBox1.Controls.Add(Me.ButtonReturn)
        Me.GroupBox1.Controls.Add(Me.ListView1)
        Me.GroupBox1.Controls.Add(Me.ButtonLet)
        Me.GroupBox1.Controls.Add(Me.ButtonInit)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 41)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(499, 326)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "USBメモリ"
        '
        'LblMsg3
        '
        Me.LblMsg3.AutoSize = True
        Me.LblMsg3.Location = New System.Drawing.Point(290, 28)
        Me.LblMsg3.Name = "LblMsg3"
        Me.LblMsg3.Size = New System.Drawing.Size(113, 12)
        Me.LblMsg3.TabIndex = 15
        Me.LblMsg3.Text = "書き込み確認中です。"
        Me.LblMsg3.Visible = False
        '
        'LblInfo
        '
        Me.LblInfo.AutoSize = True
        Me.LblInfo.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.LblInfo.Location = New System.Drawing.Point(279, 26)
        Me.LblInfo.Name = "LblInfo"
        Me.LblInfo.Size = New System.Drawing.Size(0, 12)
        Me.LblInfo.TabIndex = 14
        '
        'ButtonOut
        '
        Me.ButtonOut.Location = New System.Drawing.Point(154, 15)
        Me.ButtonOut.Name = "ButtonOut"
        Me.ButtonOut.Size = New System.Drawing.Size(90, 35)
        Me.ButtonOut.TabIndex = 2
        Me.ButtonOut.Text = "取り出し"
        Me.ButtonOut.UseVisualStyleBackColor = True
        '
        'ComboDrive
        '
        Me.ComboDrive.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboDrive.FormattingEnabled = True
        Me.ComboDrive.Location = New System.Drawing.Point(67, 23)
        Me.ComboDrive.Name = "ComboDrive"
        Me.ComboDrive.Size = New System.Drawing.Size(45, 20)
        Me.ComboDrive.TabIndex = 1
        '
        'ButtonUser
        '
        Me.ButtonUser.Location = New System.Drawing.Point(6, 271)
        Me.ButtonUser.Name = "ButtonUser"
        Me.ButtonUser.Size = New System.Drawing.Size(116, 45)
        Me.ButtonUser.TabIndex = 6
        Me.ButtonUser.Text = "使用可能にする..."
        Me.ButtonUser.UseVisualStyleBackColor = True
        '
        'ListView3
        '
        Me.ListView3.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader6, Me.ColumnHeader7})
        Me.ListView3.ContextMenuStrip = Me.ContextMenuStrip1
        Me.ListView3.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.ListView3.Items.AddRange(New System.Windows.Forms.ListViewItem() {ListViewItem1, ListViewItem2, ListViewItem3, ListViewItem4, ListViewItem5, ListViewItem6, ListViewItem7, ListViewItem8, ListViewItem9, ListViewItem10})
        Me.ListView3.Location = New System.Drawing.Point(251, 56)
        Me.ListView3.MultiSelect = False
        Me.ListView3.Name = "ListView3"
        Me.ListView3.Size = New System.Drawing.Size(238, 209)
        Me.ListView3.TabIndex = 4
        Me.ListView3.UseCompatibleStateImageBehavior = False
        Me.ListView3.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader6
        '
        Me.ColumnHeader6.Text = "項目"
        Me.ColumnHeader6.Width = 89
        '
        'ColumnHeader7
        '
        Me.ColumnHeader7.Text = "内容"
        Me.ColumnHeader7.Width = 139
        '
        'ButtonReturn
        '
        Me.ButtonReturn.Location = New System.Drawing.Point(373, 271)
        Me.ButtonReturn.Name = "ButtonReturn"
        Me.ButtonReturn.Size = New System.Drawing.Size(116, 45)
        Me.ButtonReturn.TabIndex = 8
        Me.ButtonReturn.TabStop = False
        Me.ButtonReturn.Text = "返却する"
        Me.ButtonReturn.UseVisualStyleBackColor = True
        '
        'ListView1
        '
        Me.ListView1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2})
        ListViewGroup1.Header = "システム"
        ListViewGroup1.Name = "システム"
        ListViewGroup2.Header = "個人用データ"
        ListViewGroup2.Name = "ListViewGroup2"
        Me.ListView1.Groups.AddRange(New System.Windows.Forms.ListViewGroup() {ListViewGroup1, ListViewGroup2})
        Me.ListView1.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.ListView1.Location = New System.Drawing.Point(7, 56)
        Me.ListView1.MultiSelect = False
        Me.ListView1.Name = "ListView1"
        Me.ListView1.Size = New System.Drawing.Size(238, 209)
        Me.ListView1.TabIndex = 3
        Me.ListView1.UseCompatibleStateImageBehavior = False
        Me.ListView1.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "項目"
        Me.ColumnHeader1.Width = 94
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "状態"
        Me.ColumnHeader2.Width = 125
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(15, 26)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(46, 12)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "ドライブ："
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.変更EToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(130, 26)
        '
        '変更EToolStripMenuItem
        '
        Me.変更EToolStripMenuItem.Name = "変更EToolStripMenuItem"
        Me.変更EToolStripMenuItem.Size = New System.Drawing.Size(129, 22)
        Me.変更EToolStripMenuItem.Text = "変更(&E)..."
        '
        'TxtUSBID
        '
        Me.TxtUSBID.Location = New System.Drawing.Point(546, 254)
        Me.TxtUSBID.Name = "TxtUSBID"
        Me.TxtUSBID.ReadOnly = True
        Me.TxtUSBID.Size = New System.Drawing.Size(189, 19)
        Me.TxtUSBID.TabIndex = 11
        '
        'ListView2
        '
        Me.ListView2.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader3, Me.ColumnHeader4, Me.ColumnHeader5, Me.ColumnHeader8})
        Me.ListView2.Location = New System.Drawing.Point(535, 32)
        Me.ListView2.Name = "ListView2"
        Me.ListView2.Size = New System.Drawing.Size(316, 103)
        Me.ListView2.TabIndex = 9
        Me.ListView2.UseCompatibleStateImageBehavior = False
        Me.ListView2.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "ドライブ"
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.Text = "管理番号"
        '
        'ColumnHeader5
        '
        Me.ColumnHeader5.Text = "メーカー"
        '
        'ColumnHeader8
        '
        Me.ColumnHeader8.Text = "モデル"
        '
        'Process1
        '
        Me.Process1.StartInfo.Domain = ""
        Me.Process1.StartInfo.LoadUserProfile = False
        Me.Process1.StartInfo.Password = Nothing
        Me.Process1.StartInfo.StandardErrorEncoding = Nothing
        Me.Process1.StartInfo.StandardOutputEncoding = Nothing
        Me.Process1.StartInfo.UserName = ""
        Me.Process1.SynchronizingObject = Me
        '
        'Process2
        '
        Me.Process2.StartInfo.Domain = ""
        Me.Process2.StartInfo.LoadUserProfile = False
        Me.Process2.StartInfo.Password = Nothing
        Me.Process2.StartInfo.StandardErrorEncoding = Nothing
        Me.Process2.StartInfo.StandardOutputEncoding = Nothing
        Me.Process2.StartInfo.UserName = ""
        Me.Process2.SynchronizingObject = Me
        '
        'ListBox1
        '
        Me.ListBox1.FormattingEnabled = True
        Me.ListBox1.ItemHeight = 12
        Me.ListBox1.Location = New System.Drawing.Point(535, 141)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.Size = New System.Drawing.Size(178, 76)
        Me.ListBox1.TabIndex = 11
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(634, 226)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(34, 22)
        Me.Button2.TabIndex = 12
        Me.Button2.Text = "消去"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(18, 401)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(38, 12)
        Me.Label2.TabIndex = 13
        Me.Label2.Text = "Label2"
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ファイルFToolStripMenuItem, Me.ツールTToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(523, 26)
        Me.MenuStrip1.TabIndex = 15
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'ファイルFToolStripMenuItem
        '
        Me.ファイルFToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.参照OToolStripMenuItem, Me.閉じるCToolStripMenuItem})
        Me.ファイルFToolStripMenuItem.Name = "ファイルFToolStripMenuItem"
        Me.ファイルFToolStripMenuItem.Size = New System.Drawing.Size(85, 22)
        Me.ファイルFToolStripMenuItem.Text = "ファイル(&F)"
        '
        '参照OToolStripMenuItem
        '
        Me.参照OToolStripMenuItem.Name = "参照OToolStripMenuItem"
        Me.参照OToolStripMenuItem.Size = New System.Drawing.Size(131, 22)
        Me.参照OToolStripMenuItem.Text = "参照(&O)..."
        '
        '閉じるCToolStripMenuItem
        '
        Me.閉じるCToolStripMenuItem.Name = "閉じるCToolStripMenuItem"
        Me.閉じるCToolStripMenuItem.Size = New System.Drawing.Size(131, 22)
        Me.閉じるCToolStripMenuItem.Text = "閉じる(&C)"
        '
        'ツールTToolStripMenuItem
        '
        Me.ツールTToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ドライブ情報の更新DToolStripMenuItem, Me.使用禁止を解くUToolStripMenuItem, Me.個人PC情報PToolStripMenuItem, Me.USBメモリ情報の更新ToolStripMenuItem, Me.解除キー作成ToolStripMenuItem})
        Me.ツールTToolStripMenuItem.Name = "ツールTToolStripMenuItem"
        Me.ツールTToolStripMenuItem.Size = New System.Drawing.Size(99, 22)
        Me.ツールTToolStripMenuItem.Text = "オプション(&O)"
        '
        'ドライブ情報の更新DToolStripMenuItem
        '
        Me.ドライブ情報の更新DToolStripMenuItem.Name = "ドライブ情報の更新DToolStripMenuItem"
        Me.ドライブ情報の更新DToolStripMenuItem.Size = New System.Drawing.Size(215, 22)
        Me.ドライブ情報の更新DToolStripMenuItem.Text = "ドライブ情報の更新(&D)"
        '
        '使用禁止を解くUToolStripMenuItem
        '
        Me.使用禁止を解くUToolStripMenuItem.Enabled = False
        Me.使用禁止を解くUToolStripMenuItem.Name = "使用禁止を解くUToolStripMenuItem"
        Me.使用禁止を解くUToolStripMenuItem.Size = New System.Drawing.Size(215, 22)
        Me.使用禁止を解くUToolStripMenuItem.Text = "使用禁止を解く(&U)"
        '
        '個人PC情報PToolStripMenuItem
        '
        Me.個人PC情報PToolStripMenuItem.Name = "個人PC情報PToolStripMenuItem"
        Me.個人PC情報PToolStripMenuItem.Size = New System.Drawing.Size(215, 22)
        Me.個人PC情報PToolStripMenuItem.Text = "個人PC情報(&P)..."
        Me.個人PC情報PToolStripMenuItem.Visible = False
        '
        'USBメモリ情報の更新ToolStripMenuItem
        '
        Me.USBメモリ情報の更新ToolStripMenuItem.Name = "USBメモリ情報の更新ToolStripMenuItem"
        Me.USBメモリ情報の更新ToolStripMenuItem.Size = New System.Drawing.Size(215, 22)
        Me.USBメモリ情報の更新ToolStripMenuItem.Text = "USBメモリ情報の更新(&R)"
        '
        '解除キー作成ToolStripMenuItem
        '
        Me.解除キー作成ToolStripMenuItem.Name = "解除キー作成ToolStripMenuItem"
        Me.解除キー作成ToolStripMenuItem.Size = New System.Drawing.Size(215, 22)
        Me.解除キー作成ToolStripMenuItem.Text = "解除キーの作成(&M)"
        '
        'LblMsg
        '
        Me.LblMsg.AutoSize = True
        Me.LblMsg.ForeColor = System.Drawing.Color.Black
        Me.LblMsg.Location = New System.Drawing.Point(167, 29)
        Me.LblMsg.Name = "LblMsg"
        Me.LblMsg.Size = New System.Drawing.Size(124, 12)
        Me.LblMsg.TabIndex = 16
        Me.LblMsg.Text = "USBメモリを挿してください"
        '
        'LblMsg2
        '
        Me.LblMsg2.AutoSize = True
        Me.LblMsg2.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.LblMsg2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.LblMsg2.Location = New System.Drawing.Point(122, 29)
        Me.LblMsg2.Name = "LblMsg2"
        Me.LblMsg2.Size = New System.Drawing.Size(274, 13)
        Me.LblMsg2.TabIndex = 17
        Me.LblMsg2.Text = "データを保存しています。しばらくお待ちください。"
        Me.LblMsg2.Visible = False
        '
        'Timer1
        '
        Me.Timer1.Interval = 1500
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(523, 379)
        Me.Controls.Add(Me.LblMsg2)
        Me.Controls.Add(Me.LblMsg)
        Me.Controls.Add(Me.TxtUSBID)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.ListBox1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.ListView2)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form1"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "USBメモリ管理"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ButtonInit As Button
    Friend WithEvents ButtonLet As Button
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents Label1 As Label
    Friend WithEvents ComboDrive As System.Windows.Forms.ComboBox
    Friend WithEvents ButtonOut As System.Windows.Forms.Button
    Friend WithEvents ListView1 As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ButtonReturn As System.Windows.Forms.Button
    Friend WithEvents ListView2 As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader5 As System.Windows.Forms.ColumnHeader
End Class

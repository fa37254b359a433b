Partial Class Form2
    Inherits System.Windows.Forms.Form

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ListViewUSB = New System.Windows.Forms.ListView()
        Me.ID = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Purchase = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Maker = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Mode = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.SN = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.[Type] = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.User = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Func = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Attest = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.PC = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Invalid = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Note = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.UseDate = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Date1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Date2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Halt = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Home = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.編集EToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.追加ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.使用停止SToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.使用再開GToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.無効ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.削除ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ファイルFToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.参照OToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ファイル書出ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.エクスポートToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.インポートToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator10 = New System.Windows.Forms.ToolStripSeparator()
        Me.閉じるCToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.編集EToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.追加ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.編集EToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator()
        Me.使用者ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.使用停止SToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.使用再開GToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.無効IToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.削除ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.すべて使用停止AToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.すべて使用再開BToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.表示VToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.使用中ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.使用期間外ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.使用停止ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.使用禁止ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.管理者保管ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.最新の情報に更新ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.変更履歴ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.オプションToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.選択ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.解除ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LblMsg = New System.Windows.Forms.Label()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel2 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel3 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel4 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel5 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel6 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ListViewUSB
        '
        Me.ListViewUSB.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListViewUSB.CheckBoxes = True
        Me.ListViewUSB.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ID, Me.Purchase, Me.Maker, Me.Mode, Me.SN, Me.[Type], Me.User, Me.Func, Me.Attest, Me.PC, Me.Invalid, Me.Note, Me.UseDate, Me.Date1, Me.Date2, Me.Halt, Me.Home})
        Me.ListViewUSB.ContextMenuStrip = Me.ContextMenuStrip1
        Me.ListViewUSB.FullRowSelect = True
        Me.ListViewUSB.HideSelection = False
        Me.ListViewUSB.Location = New System.Drawing.Point(12, 48)
        Me.ListViewUSB.MultiSelect = False
        Me.ListViewUSB.Name = "ListViewUSB"
        Me.ListViewUSB.Size = New System.Drawing.Size(960, 480)
        Me.ListViewUSB.TabIndex = 0
        Me.ListViewUSB.UseCompatibleStateImageBehavior = False
        Me.ListViewUSB.View = System.Windows.Forms.View.Details
        '
        'ID
        '
        Me.ID.Text = "ID"
        Me.ID.Width = 120
        '
        'Purchase
        '
        Me.Purchase.Text = "購入日"
        Me.Purchase.Width = 80
        '
        'Maker
        '
        Me.Maker.Text = "メーカー"
        Me.Maker.Width = 90
        '
        'Mode
        '
        Me.Mode.Text = "型番"
        Me.Mode.Width = 90
        '
        'SN
        '
        Me.SN.Text = "管理番号"
        Me.SN.Width = 80
        '
        'Type
        '
        Me.[Type].Text = "形態"
        Me.[Type].Width = 45
        '
        'User
        '
        Me.User.Text = "使用者"
        Me.User.Width = 90
        '
        'Func
        '
        Me.Func.Text = "機能"
        Me.Func.Width = 80
        '
        'Attest
        '
        Me.Attest.Text = "ログオン"
        Me.Attest.Width = 90
        '
        'PC
        '
        Me.PC.Text = "許可PC"
        Me.PC.Width = 50
        '
        'Invalid
        '
        Me.Invalid.Text = "無効化日"
        Me.Invalid.Width = 80
        '
        'Note
        '
        Me.Note.Text = "無効化理由"
        Me.Note.Width = 90
        '
        'UseDate
        '
        Me.UseDate.Text = "更新日"
        Me.UseDate.Width = 120
        '
        'Date1
        '
        Me.Date1.Text = "使用開始"
        Me.Date1.Width = 120
        '
        'Date2
        '
        Me.Date2.Text = "使用終了"
        Me.Date2.Width = 120
        '
        'Halt
        '
        Me.Halt.Text = "使用停止"
        Me.Halt.Width = 60
        '
        'Home
        '
        Me.Home.Text = "ホーム"
        Me.Home.Width = 100
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.編集EToolStripMenuItem, Me.追加ToolStripMenuItem1, Me.ToolStripSeparator6, Me.使用停止SToolStripMenuItem, Me.使用再開GToolStripMenuItem, Me.無効ToolStripMenuItem, Me.ToolStripSeparator7, Me.削除ToolStripMenuItem1})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(160, 148)
        '
        '編集EToolStripMenuItem
        '
        Me.編集EToolStripMenuItem.Name = "編集EToolStripMenuItem"
        Me.編集EToolStripMenuItem.Size = New System.Drawing.Size(159, 22)
        Me.編集EToolStripMenuItem.Text = "編集(&E)..."
        '
        '追加ToolStripMenuItem1
        '
        Me.追加ToolStripMenuItem1.Name = "追加ToolStripMenuItem1"
        Me.追加ToolStripMenuItem1.Size = New System.Drawing.Size(159, 22)
        Me.追加ToolStripMenuItem1.Text = "追加(&N)..."
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(156, 6)
        '
        '使用停止SToolStripMenuItem
        '
        Me.使用停止SToolStripMenuItem.Name = "使用停止SToolStripMenuItem"
        Me.使用停止SToolStripMenuItem.Size = New System.Drawing.Size(159, 22)
        Me.使用停止SToolStripMenuItem.Text = "使用停止(&S)"
        '
        '使用再開GToolStripMenuItem
        '
        Me.使用再開GToolStripMenuItem.Name = "使用再開GToolStripMenuItem"
        Me.使用再開GToolStripMenuItem.Size = New System.Drawing.Size(159, 22)
        Me.使用再開GToolStripMenuItem.Text = "使用再開(&G)"
        '
        '無効ToolStripMenuItem
        '
        Me.無効ToolStripMenuItem.Name = "無効ToolStripMenuItem"
        Me.無効ToolStripMenuItem.Size = New System.Drawing.Size(159, 22)
        Me.無効ToolStripMenuItem.Text = "無効(&I)..."
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(156, 6)
        '
        '削除ToolStripMenuItem1
        '
        Me.削除ToolStripMenuItem1.Name = "削除ToolStripMenuItem1"
        Me.削除ToolStripMenuItem1.Size = New System.Drawing.Size(159, 22)
        Me.削除ToolStripMenuItem1.Text = "削除(&D)"
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ファイルFToolStripMenuItem, Me.編集EToolStripMenuItem1, Me.表示VToolStripMenuItem, Me.オプションToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(984, 26)
        Me.MenuStrip1.TabIndex = 1
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'ファイルFToolStripMenuItem
        '
        Me.ファイルFToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.参照OToolStripMenuItem, Me.ToolStripSeparator1, Me.ファイル書出ToolStripMenuItem, Me.ToolStripSeparator8, Me.エクスポートToolStripMenuItem, Me.インポートToolStripMenuItem, Me.ToolStripSeparator10, Me.閉じるCToolStripMenuItem})
        Me.ファイルFToolStripMenuItem.Name = "ファイルFToolStripMenuItem"
        Me.ファイルFToolStripMenuItem.Size = New System.Drawing.Size(80, 22)
        Me.ファイルFToolStripMenuItem.Text = "ファイル(&F)"
        '
        '参照OToolStripMenuItem
        '
        Me.参照OToolStripMenuItem.Name = "参照OToolStripMenuItem"
        Me.参照OToolStripMenuItem.Size = New System.Drawing.Size(200, 22)
        Me.参照OToolStripMenuItem.Text = "参照(&O)..."
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(197, 6)
        '
        'ファイル書出ToolStripMenuItem
        '
        Me.ファイル書出ToolStripMenuItem.Name = "ファイル書出ToolStripMenuItem"
        Me.ファイル書出ToolStripMenuItem.Size = New System.Drawing.Size(200, 22)
        Me.ファイル書出ToolStripMenuItem.Text = "ファイル書出..."
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ToolStripSeparator8.Size = New System.Drawing.Size(197, 6)
        '
        'エクスポートToolStripMenuItem
        '
        Me.エクスポートToolStripMenuItem.Name = "エクスポートToolStripMenuItem"
        Me.エクスポートToolStripMenuItem.Size = New System.Drawing.Size(200, 22)
        Me.エクスポートToolStripMenuItem.Text = "エクスポート..."
        '
        'インポートToolStripMenuItem
        '
        Me.インポートToolStripMenuItem.Name = "インポートToolStripMenuItem"
        Me.インポートToolStripMenuItem.Size = New System.Drawing.Size(200, 22)
        Me.インポートToolStripMenuItem.Text = "インポート..."
        '
        'ToolStripSeparator10
        '
        Me.ToolStripSeparator10.Name = "ToolStripSeparator10"
        Me.ToolStripSeparator10.Size = New System.Drawing.Size(197, 6)
        '
        '閉じるCToolStripMenuItem
        '
        Me.閉じるCToolStripMenuItem.Name = "閉じるCToolStripMenuItem"
        Me.閉じるCToolStripMenuItem.Size = New System.Drawing.Size(200, 22)
        Me.閉じるCToolStripMenuItem.Text = "閉じる(&C)"
        '
        '編集EToolStripMenuItem1
        '
        Me.編集EToolStripMenuItem1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.追加ToolStripMenuItem, Me.編集EToolStripMenuItem2, Me.ToolStripSeparator9, Me.使用者ToolStripMenuItem, Me.ToolStripSeparator2, Me.使用停止SToolStripMenuItem1, Me.使用再開GToolStripMenuItem1, Me.無効IToolStripMenuItem, Me.ToolStripSeparator4, Me.削除ToolStripMenuItem, Me.ToolStripSeparator3, Me.すべて使用停止AToolStripMenuItem, Me.すべて使用再開BToolStripMenuItem})
        Me.編集EToolStripMenuItem1.Name = "編集EToolStripMenuItem1"
        Me.編集EToolStripMenuItem1.Size = New System.Drawing.Size(80, 22)
        Me.編集EToolStripMenuItem1.Text = "編集(&E)"
        '
        '追加ToolStripMenuItem
        '
        Me.追加ToolStripMenuItem.Name = "追加ToolStripMenuItem"
        Me.追加ToolStripMenuItem.Size = New System.Drawing.Size(200, 22)
        Me.追加ToolStripMenuItem.Text = "追加(&N)..."
        '
        '編集EToolStripMenuItem2
        '
        Me.編集EToolStripMenuItem2.Name = "編集EToolStripMenuItem2"
        Me.編集EToolStripMenuItem2.Size = New System.Drawing.Size(200, 22)
        Me.編集EToolStripMenuItem2.Text = "編集(&E)..."
        '
        'ToolStripSeparator9
        '
        Me.ToolStripSeparator9.Name = "ToolStripSeparator9"
        Me.ToolStripSeparator9.Size = New System.Drawing.Size(197, 6)
        '
        '使用者ToolStripMenuItem
        '
        Me.使用者ToolStripMenuItem.Name = "使用者ToolStripMenuItem"
        Me.使用者ToolStripMenuItem.Size = New System.Drawing.Size(200, 22)
        Me.使用者ToolStripMenuItem.Text = "使用者(&U)..."
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(197, 6)
        '
        '使用停止SToolStripMenuItem1
        '
        Me.使用停止SToolStripMenuItem1.Name = "使用停止SToolStripMenuItem1"
        Me.使用停止SToolStripMenuItem1.Size = New System.Drawing.Size(200, 22)
        Me.使用停止SToolStripMenuItem1.Text = "使用停止(&S)"
        '
        '使用再開GToolStripMenuItem1
        '
        Me.使用再開GToolStripMenuItem1.Name = "使用再開GToolStripMenuItem1"
        Me.使用再開GToolStripMenuItem1.Size = New System.Drawing.Size(200, 22)
        Me.使用再開GToolStripMenuItem1.Text = "使用再開(&G)"
        '
        '無効IToolStripMenuItem
        '
        Me.無効IToolStripMenuItem.Name = "無効IToolStripMenuItem"
        Me.無効IToolStripMenuItem.Size = New System.Drawing.Size(200, 22)
        Me.無効IToolStripMenuItem.Text = "無効(&I)..."
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(197, 6)
        '
        '削除ToolStripMenuItem
        '
        Me.削除ToolStripMenuItem.Name = "削除ToolStripMenuItem"
        Me.削除ToolStripMenuItem.Size = New System.Drawing.Size(200, 22)
        Me.削除ToolStripMenuItem.Text = "削除(&D)"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(197, 6)
        '
        'すべて使用停止AToolStripMenuItem
        '
        Me.すべて使用停止AToolStripMenuItem.Name = "すべて使用停止AToolStripMenuItem"
        Me.すべて使用停止AToolStripMenuItem.Size = New System.Drawing.Size(200, 22)
        Me.すべて使用停止AToolStripMenuItem.Text = "すべて使用停止(&A)"
        '
        'すべて使用再開BToolStripMenuItem
        '
        Me.すべて使用再開BToolStripMenuItem.Name = "すべて使用再開BToolStripMenuItem"
        Me.すべて使用再開BToolStripMenuItem.Size = New System.Drawing.Size(200, 22)
        Me.すべて使用再開BToolStripMenuItem.Text = "すべて使用再開(&B)"
        '
        '表示VToolStripMenuItem
        '
        Me.表示VToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.使用中ToolStripMenuItem, Me.使用期間外ToolStripMenuItem, Me.使用停止ToolStripMenuItem, Me.使用禁止ToolStripMenuItem, Me.管理者保管ToolStripMenuItem, Me.ToolStripSeparator5, Me.最新の情報に更新ToolStripMenuItem, Me.変更履歴ToolStripMenuItem})
        Me.表示VToolStripMenuItem.Name = "表示VToolStripMenuItem"
        Me.表示VToolStripMenuItem.Size = New System.Drawing.Size(80, 22)
        Me.表示VToolStripMenuItem.Text = "表示(&V)"
        '
        '使用中ToolStripMenuItem
        '
        Me.使用中ToolStripMenuItem.Checked = True
        Me.使用中ToolStripMenuItem.CheckOnClick = True
        Me.使用中ToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.使用中ToolStripMenuItem.Name = "使用中ToolStripMenuItem"
        Me.使用中ToolStripMenuItem.Size = New System.Drawing.Size(200, 22)
        Me.使用中ToolStripMenuItem.Text = "使用中"
        '
        '使用期間外ToolStripMenuItem
        '
        Me.使用期間外ToolStripMenuItem.Checked = True
        Me.使用期間外ToolStripMenuItem.CheckOnClick = True
        Me.使用期間外ToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.使用期間外ToolStripMenuItem.Name = "使用期間外ToolStripMenuItem"
        Me.使用期間外ToolStripMenuItem.Size = New System.Drawing.Size(200, 22)
        Me.使用期間外ToolStripMenuItem.Text = "使用期間外"
        '
        '使用停止ToolStripMenuItem
        '
        Me.使用停止ToolStripMenuItem.Checked = True
        Me.使用停止ToolStripMenuItem.CheckOnClick = True
        Me.使用停止ToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.使用停止ToolStripMenuItem.Name = "使用停止ToolStripMenuItem"
        Me.使用停止ToolStripMenuItem.Size = New System.Drawing.Size(200, 22)
        Me.使用停止ToolStripMenuItem.Text = "使用停止"
        '
        '使用禁止ToolStripMenuItem
        '
        Me.使用禁止ToolStripMenuItem.Checked = True
        Me.使用禁止ToolStripMenuItem.CheckOnClick = True
        Me.使用禁止ToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.使用禁止ToolStripMenuItem.Name = "使用禁止ToolStripMenuItem"
        Me.使用禁止ToolStripMenuItem.Size = New System.Drawing.Size(200, 22)
        Me.使用禁止ToolStripMenuItem.Text = "使用禁止"
        '
        '管理者保管ToolStripMenuItem
        '
        Me.管理者保管ToolStripMenuItem.Checked = True
        Me.管理者保管ToolStripMenuItem.CheckOnClick = True
        Me.管理者保管ToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.管理者保管ToolStripMenuItem.Name = "管理者保管ToolStripMenuItem"
        Me.管理者保管ToolStripMenuItem.Size = New System.Drawing.Size(200, 22)
        Me.管理者保管ToolStripMenuItem.Text = "管理者保管"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(197, 6)
        '
        '最新の情報に更新ToolStripMenuItem
        '
        Me.最新の情報に更新ToolStripMenuItem.Name = "最新の情報に更新ToolStripMenuItem"
        Me.最新の情報に更新ToolStripMenuItem.ShortcutKeys = System.Windows.Forms.Keys.F5
        Me.最新の情報に更新ToolStripMenuItem.Size = New System.Drawing.Size(200, 22)
        Me.最新の情報に更新ToolStripMenuItem.Text = "最新の情報に更新(&R)"
        '
        '変更履歴ToolStripMenuItem
        '
        Me.変更履歴ToolStripMenuItem.Name = "変更履歴ToolStripMenuItem"
        Me.変更履歴ToolStripMenuItem.Size = New System.Drawing.Size(200, 22)
        Me.変更履歴ToolStripMenuItem.Text = "すべての変更履歴(&H)..."
        '
        'オプションToolStripMenuItem
        '
        Me.オプションToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.選択ToolStripMenuItem, Me.解除ToolStripMenuItem})
        Me.オプションToolStripMenuItem.Name = "オプションToolStripMenuItem"
        Me.オプションToolStripMenuItem.Size = New System.Drawing.Size(80, 22)
        Me.オプションToolStripMenuItem.Text = "オプション(&O)"
        '
        '選択ToolStripMenuItem
        '
        Me.選択ToolStripMenuItem.Name = "選択ToolStripMenuItem"
        Me.選択ToolStripMenuItem.Size = New System.Drawing.Size(200, 22)
        Me.選択ToolStripMenuItem.Text = "すべて選択(&A)"
        '
        '解除ToolStripMenuItem
        '
        Me.解除ToolStripMenuItem.Name = "解除ToolStripMenuItem"
        Me.解除ToolStripMenuItem.Size = New System.Drawing.Size(200, 22)
        Me.解除ToolStripMenuItem.Text = "すべて解除(&C)"
        '
        'LblMsg
        '
        Me.LblMsg.AutoSize = True
        Me.LblMsg.Location = New System.Drawing.Point(12, 30)
        Me.LblMsg.Name = "LblMsg"
        Me.LblMsg.Size = New System.Drawing.Size(0, 12)
        Me.LblMsg.TabIndex = 2
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1, Me.ToolStripStatusLabel2, Me.ToolStripStatusLabel3, Me.ToolStripStatusLabel4, Me.ToolStripStatusLabel5, Me.ToolStripStatusLabel6})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 539)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(984, 23)
        Me.StatusStrip1.TabIndex = 3
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(100, 18)
        '
        'ToolStripStatusLabel2
        '
        Me.ToolStripStatusLabel2.Name = "ToolStripStatusLabel2"
        Me.ToolStripStatusLabel2.Size = New System.Drawing.Size(100, 18)
        '
        'ToolStripStatusLabel3
        '
        Me.ToolStripStatusLabel3.Name = "ToolStripStatusLabel3"
        Me.ToolStripStatusLabel3.Size = New System.Drawing.Size(100, 18)
        '
        'ToolStripStatusLabel4
        '
        Me.ToolStripStatusLabel4.Name = "ToolStripStatusLabel4"
        Me.ToolStripStatusLabel4.Size = New System.Drawing.Size(100, 18)
        '
        'ToolStripStatusLabel5
        '
        Me.ToolStripStatusLabel5.Name = "ToolStripStatusLabel5"
        Me.ToolStripStatusLabel5.Size = New System.Drawing.Size(100, 18)
        '
        'ToolStripStatusLabel6
        '
        Me.ToolStripStatusLabel6.Name = "ToolStripStatusLabel6"
        Me.ToolStripStatusLabel6.Size = New System.Drawing.Size(100, 18)
        '
        'Form2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(984, 562)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.LblMsg)
        Me.Controls.Add(Me.ListViewUSB)
        Me.Controls.Add(Me.MenuStrip1)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MinimizeBox = False
        Me.Name = "Form2"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "USBメモリ一覧"
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ListViewUSB As System.Windows.Forms.ListView
    Friend WithEvents Purchase As System.Windows.Forms.ColumnHeader
    Friend WithEvents Maker As System.Windows.Forms.ColumnHeader
    Friend WithEvents Mode As System.Windows.Forms.ColumnHeader
    Friend WithEvents SN As System.Windows.Forms.ColumnHeader
    Friend WithEvents [Type] As System.Windows.Forms.ColumnHeader
    Friend WithEvents Invalid As System.Windows.Forms.ColumnHeader
    Friend WithEvents Note As System.Windows.Forms.ColumnHeader
    Friend WithEvents User As System.Windows.Forms.ColumnHeader
    Friend WithEvents PC As System.Windows.Forms.ColumnHeader
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents 無効ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents ファイルFToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 閉じるCToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ID As System.Windows.Forms.ColumnHeader
    Friend WithEvents 編集EToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents 参照OToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 使用停止SToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 使用再開GToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 編集EToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 使用停止SToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 使用再開GToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 無効IToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents 編集EToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents すべて使用停止AToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents すべて使用再開BToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LblMsg As System.Windows.Forms.Label
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel2 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel3 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel4 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel5 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents UseDate As System.Windows.Forms.ColumnHeader
    Friend WithEvents Date1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Date2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Halt As System.Windows.Forms.ColumnHeader
    Friend WithEvents ToolStripStatusLabel6 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents Func As System.Windows.Forms.ColumnHeader
    Friend WithEvents Attest As System.Windows.Forms.ColumnHeader
    Friend WithEvents 表示VToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 使用中ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 使用期間外ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 使用停止ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 使用禁止ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 管理者保管ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents 削除ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents 最新の情報に更新ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents 削除ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents 追加ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 追加ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Home As System.Windows.Forms.ColumnHeader
    Friend WithEvents オプションToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 選択ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 解除ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 変更履歴ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form5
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
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.ファイルFToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.使用記録の検索SToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.閉じるCToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.USBメモリMToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.USBメモリ一覧LToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.USBメモリ管理UToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ツールTToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.環境設定EToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.管理者権限AToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.URL参照許可KToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.パスワード変更PToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ファイルFToolStripMenuItem, Me.USBメモリMToolStripMenuItem, Me.ツールTToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(784, 26)
        Me.MenuStrip1.TabIndex = 0
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'ファイルFToolStripMenuItem
        '
        Me.ファイルFToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.使用記録の検索SToolStripMenuItem, Me.ToolStripSeparator1, Me.閉じるCToolStripMenuItem})
        Me.ファイルFToolStripMenuItem.Name = "ファイルFToolStripMenuItem"
        Me.ファイルFToolStripMenuItem.Size = New System.Drawing.Size(85, 22)
        Me.ファイルFToolStripMenuItem.Text = "ファイル(&F)"
        '
        '使用記録の検索SToolStripMenuItem
        '
        Me.使用記録の検索SToolStripMenuItem.Name = "使用記録の検索SToolStripMenuItem"
        Me.使用記録の検索SToolStripMenuItem.Size = New System.Drawing.Size(172, 22)
        Me.使用記録の検索SToolStripMenuItem.Text = "使用記録の検索(&S)..."
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(169, 6)
        '
        '閉じるCToolStripMenuItem
        '
        Me.閉じるCToolStripMenuItem.Name = "閉じるCToolStripMenuItem"
        Me.閉じるCToolStripMenuItem.Size = New System.Drawing.Size(172, 22)
        Me.閉じるCToolStripMenuItem.Text = "閉じる(&C)"
        '
        'USBメモリMToolStripMenuItem
        '
        Me.USBメモリMToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.USBメモリ一覧LToolStripMenuItem, Me.USBメモリ管理UToolStripMenuItem})
        Me.USBメモリMToolStripMenuItem.Name = "USBメモリMToolStripMenuItem"
        Me.USBメモリMToolStripMenuItem.Size = New System.Drawing.Size(85, 22)
        Me.USBメモリMToolStripMenuItem.Text = "USBメモリ(&M)"
        '
        'USBメモリ一覧LToolStripMenuItem
        '
        Me.USBメモリ一覧LToolStripMenuItem.Name = "USBメモリ一覧LToolStripMenuItem"
        Me.USBメモリ一覧LToolStripMenuItem.Size = New System.Drawing.Size(172, 22)
        Me.USBメモリ一覧LToolStripMenuItem.Text = "USBメモリ一覧(&L)..."
        '
        'USBメモリ管理UToolStripMenuItem
        '
        Me.USBメモリ管理UToolStripMenuItem.Name = "USBメモリ管理UToolStripMenuItem"
        Me.USBメモリ管理UToolStripMenuItem.Size = New System.Drawing.Size(172, 22)
        Me.USBメモリ管理UToolStripMenuItem.Text = "USBメモリ管理(&U)..."
        '
        'ツールTToolStripMenuItem
        '
        Me.ツールTToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.環境設定EToolStripMenuItem, Me.管理者権限AToolStripMenuItem, Me.URL参照許可KToolStripMenuItem, Me.ToolStripSeparator2, Me.パスワード変更PToolStripMenuItem})
        Me.ツールTToolStripMenuItem.Name = "ツールTToolStripMenuItem"
        Me.ツールTToolStripMenuItem.Size = New System.Drawing.Size(85, 22)
        Me.ツールTToolStripMenuItem.Text = "ツール(&T)"
        '
        '環境設定EToolStripMenuItem
        '
        Me.環境設定EToolStripMenuItem.Name = "環境設定EToolStripMenuItem"
        Me.環境設定EToolStripMenuItem.Size = New System.Drawing.Size(172, 22)
        Me.環境設定EToolStripMenuItem.Text = "環境設定(&E)..."
        '
        '管理者権限AToolStripMenuItem
        '
        Me.管理者権限AToolStripMenuItem.Name = "管理者権限AToolStripMenuItem"
        Me.管理者権限AToolStripMenuItem.Size = New System.Drawing.Size(172, 22)
        Me.管理者権限AToolStripMenuItem.Text = "管理者権限(&A)..."
        '
        'URL参照許可KToolStripMenuItem
        '
        Me.URL参照許可KToolStripMenuItem.Name = "URL参照許可KToolStripMenuItem"
        Me.URL参照許可KToolStripMenuItem.Size = New System.Drawing.Size(172, 22)
        Me.URL参照許可KToolStripMenuItem.Text = "URL参照許可(&K)..."
        Me.URL参照許可KToolStripMenuItem.Visible = False
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(169, 6)
        '
        'パスワード変更PToolStripMenuItem
        '
        Me.パスワード変更PToolStripMenuItem.Name = "パスワード変更PToolStripMenuItem"
        Me.パスワード変更PToolStripMenuItem.Size = New System.Drawing.Size(172, 22)
        Me.パスワード変更PToolStripMenuItem.Text = "パスワード変更(&P)..."
        '
        'Form5
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(784, 512)
        Me.Controls.Add(Me.MenuStrip1)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "Form5"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Form5"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents ファイルFToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 使用記録の検索SToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents 閉じるCToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents USBメモリMToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents USBメモリ一覧LToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents USBメモリ管理UToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ツールTToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 環境設定EToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 管理者権限AToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents URL参照許可KToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents パスワード変更PToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class

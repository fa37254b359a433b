' Declares Form2's designer-side members: the constructor builds the controls through
' InitializeComponent, and Dispose releases the designer's component container. The WithEvents
' menu items let event handlers attach to them through Handles clauses. The class also holds an
' ADODB connection, selection and change-flag state, four Color fields and seventeen index
' constants numbered 0 to 16.
Imports ADODB
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Form2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' InitializeComponent must run first, because every control field stays Nothing until it does.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Finally makes MyBase.Dispose run even when components.Dispose throws.
        Try
            ' components stays Nothing if the designer added no components, and is disposed only
            ' on an explicit Dispose call (disposing True).
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    Friend WithEvents ToolStripSeparator9 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents 使用者ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ファイル書出ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents エクスポートToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents インポートToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator10 As System.Windows.Forms.ToolStripSeparator

    ' メンバー
    Dim m_cn As Connection = Nothing
    Dim m_SelectDB As _SelectDB
    Dim m_bChangeDB As Boolean = False
    Dim m_bChangeLetUSB As Boolean = False
    ''' <summary>
    ''' Starts at -1, below any zero-based index.
    ''' </summary>
    Dim m_iSelectItem As Integer = -1
    Dim m_NowGroup As String = ""

    Dim INVALID_COLOR As Color = Color.LightPink
    Dim USED_COLOR As Color = Color.LightSkyBlue
    Dim HALT_COLOR As Color = Color.NavajoWhite
    Dim STOP_COLOR As Color = Color.LightGreen

    ''' <summary>
    ''' The constants run 0 to 16 with no gaps, so each must keep matching the position it names.
    ''' </summary>
    Private Const Ix_ID As Integer = 0
    Private Const Ix_Purchase As Integer = 1
    Private Const Ix_Maker As Integer = 2
    Private Const Ix_Mode As Integer = 3
    Private Const Ix_SN As Integer = 4
    Private Const Ix_Type As Integer = 5
    Private Const Ix_User As Integer = 6
    Private Const Ix_Function As Integer = 7
    Private Const Ix_Logon As Integer = 8
    Private Const Ix_PC As Integer = 9
    Private Const Ix_Invalid As Integer = 10
    Private Const Ix_Note As Integer = 11
    Private Const Ix_Date As Integer = 12
    Private Const Ix_DateS As Integer = 13
    Private Const Ix_DateE As Integer = 14
    Private Const Ix_Halt As Integer = 15
    Private Const Ix_Home As Integer = 16

End Class

' Holds the form's shared state rather than its logic. It declares the designer controls as
' WithEvents fields, plus fields for the selected USB device, PC counts, an ADODB connection and a
' 100-slot PCDATA2 array. It also defines constants matching the Windows device-change message.
' The constructor builds the controls, and Dispose releases the designer container before the base
' form.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets Handles clauses in the class bind to these components' events, and rebinds
    ''' them whenever a field is reassigned.
    ''' </summary>
    Friend WithEvents Process1 As System.Diagnostics.Process
    Friend WithEvents Process2 As System.Diagnostics.Process
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ListView3 As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader6 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader7 As System.Windows.Forms.ColumnHeader
    Friend WithEvents TxtUSBID As System.Windows.Forms.TextBox
    Friend WithEvents ColumnHeader8 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents 変更EToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ButtonUser As System.Windows.Forms.Button
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents ファイルFToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 閉じるCToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LblInfo As System.Windows.Forms.Label
    Friend WithEvents 参照OToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LblMsg As System.Windows.Forms.Label
    Friend WithEvents ツールTToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 使用禁止を解くUToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LblMsg2 As System.Windows.Forms.Label
    Friend WithEvents 個人PC情報PToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ドライブ情報の更新DToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents USBメモリ情報の更新ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 解除キー作成ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents LblMsg3 As System.Windows.Forms.Label

    Private m_strUSBInfoFile As String
    Private m_SelectUSBID As String
    Private m_SelectUSBMaker As String
    Private m_SelectUSBModel As String
    Private m_bFindUSBKey As Boolean
    Private m_strUserName As String

    Private m_nOKPC As Integer
    Private m_nEntryPC As Integer
    Private m_nMAXPC As Integer
    ''' <summary>
    ''' Unsigned 32-bit, so the value ranges from 0 to 4,294,967,295 and cannot be negative.
    ''' </summary>
    Private m_iFileSize As UInt32

    ''' <summary>
    ''' Starts as Nothing, so any use must come after code that assigns an open connection.
    ''' </summary>
    Private m_cn As ADODB.Connection = Nothing
    Private m_SelectDB As _SelectDB
    Private m_bChangeDB As Boolean = False
    Private m_bChangeLetUSB As Boolean = False
    Private m_bGetDeviceInfo As Boolean = False


    Public m_nPCInfo As Integer
    ''' <summary>
    ''' Declared with upper bound 99, so it holds 100 elements indexed 0 to 99, each starting at
    ''' PCDATA2's default value.
    ''' </summary>
    Public m_dtPCInfo(99) As PCDATA2

    Private m_strScopeServer As String
    Private m_strUseDate As String

    Private m_iDeviceAdd As Integer = 0
    Private m_ExceptionData As String()

    Private m_iLastNum As Integer = 0

    Private m_strGroup As String = ""

    ' wParam に設定される値
    Const DBT_DEVICEARRIVAL As Integer = 32768     ' 挿入された
    ''' <summary>
    ''' These match the Win32 values: WM_DEVICECHANGE is &amp;H219 (537), DBT_DEVICEARRIVAL is
    ''' &amp;H8000 (32768), DBT_DEVICEREMOVECOMPLETE is &amp;H8004 (32772), and DBT_DEVTYP_VOLUME is
    ''' 2, marking a volume in the broadcast header.
    ''' </summary>
    Const DBT_DEVICEREMOVECOMPLETE As Integer = 32772   ' 取り除かれた

    ' メッセージ番号
    Const WM_DEVICECHANGE As Integer = 537

    ' lParam に設定される値
    Const DBT_DEVTYP_VOLUME As Integer = 2              ' ボリューム

    ''' <summary>
    ''' The control fields stay Nothing until InitializeComponent returns.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' components stays Nothing when no designer component needed a container. When
            ' disposing is False (the finalizer path), managed objects are left untouched.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Runs in Finally so the base form still releases its window handle even if disposing
            ' the container throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class

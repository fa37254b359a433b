' Watches Windows device-change messages: a volume arrival adds its drive letter to ListBox1 and
' ORs its unit-mask bits into m_iDeviceAdd, a removal adds a line, and both restart Timer1. Load
' reads settings and the info database and sizes the per-PC arrays; Close saves the database to
' the server and share in m_SelectDB. Menu and button handlers call helper routines and then
' mostly refresh through GetSystemInfo. ButtonUser_Click passes ListView3 values into Form4,
' writes the result to a hidden system folder on the drive and to the database, then deletes the
' section for that ID from a shared settings file.
Imports System.Runtime.InteropServices
Imports System.IO

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "USB Drive Notification"

    ' Overriding Form.WndProc() and listening for WM_DEVICE_CHANGE
    '   event notification.
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Dim iDriveLetter As Integer
        Dim cLetter() As Char
        Dim strMessage As String
        Dim usbVolume As DEV_BROADCAST_VOLUME
        Dim usbDeviceMask As DEV_BROADCAST_HDR

        ' For WM_DEVICECHANGE, WParam carries the event code and LParam points to a broadcast
        ' structure whose layout depends on the device type.
        If m.Msg = WM_DEVICECHANGE Then
            ' A USB device has been inserted or removed.
            If m.WParam.ToInt32 = DBT_DEVICEARRIVAL Then
                ' A USB device had been inserted.
                usbDeviceMask = CType(Marshal.PtrToStructure(m.LParam, _
                    GetType(DEV_BROADCAST_HDR)), DEV_BROADCAST_HDR)

                ' Make sure a volume was inserted.
                If usbDeviceMask.dbch_devicetype = DBT_DEVTYP_VOLUME Then
                    ' LParam is read as a volume structure only after the common header confirms a
                    ' volume type, so the unit-mask field is never read from some other structure
                    ' layout.
                    usbVolume = CType(Marshal.PtrToStructure(m.LParam, _
                        GetType(DEV_BROADCAST_VOLUME)), DEV_BROADCAST_VOLUME)

                    ' Find out which drive had been inserted.
                    iDriveLetter = usbVolume.dbcv_unitmask
                    ' The unit mask can have several bits set, but only one letter comes back:
                    ' with mask &H14 (bits 2 and 4, C and E), GetDriveLetter returns E.
                    cLetter = GetDriveLetter(iDriveLetter)

                    ' Print out the currently inserted drive.
                    strMessage = String.Format("挿入 --  {0}", _
                        cLetter(0).ToString.ToUpper)

                    ListBox1.Items.Insert(0, strMessage)
                    ' The log records the raw unit-mask integer, not the letter shown in the list.
                    g_Log.Print(LL_INFO, " >Form1::デバイスの挿入({0})", iDriveLetter.ToString)


                    ' Bits from successive arrivals accumulate here and are not cleared on
                    ' removal; Form1_Load sets the value to zero.
                    m_iDeviceAdd = m_iDeviceAdd Or iDriveLetter

                    ' Disabling and re-enabling Timer1 restarts its interval, so it fires one full
                    ' interval after the latest device event. DoEvents in between lets other
                    ' pending messages, including further WM_DEVICECHANGE, run first.
                    Timer1.Enabled = False
                    Application.DoEvents()
                    Timer1.Enabled = True

                End If
            ElseIf m.WParam.ToInt32 = DBT_DEVICEREMOVECOMPLETE Then
                ' USB device has been removed from the PC.
                strMessage = "取り出し"
                ' Removal reads nothing from LParam, so the list shows no drive letter and
                ' m_iDeviceAdd is left as it is.
                ListBox1.Items.Insert(0, strMessage)

                Timer1.Enabled = False
                Application.DoEvents()
                Timer1.Enabled = True

            End If
        End If

        ' Every message, handled or not, still reaches the base WndProc for default processing.
        MyBase.WndProc(m)
    End Sub

    ''' <summary>
    ''' Bit 0 of the mask maps to A, bit 1 to B, and so on, through Chr(65 + i).
    ''' </summary>
    Private Function GetDriveLetter(ByVal iChar As Integer) As Char()
        Dim iLen As Integer
        Dim i As Integer
        Dim [cChar]() As Char
        Dim bit As Integer

        iLen = 0            'テスト表示
        bit = iChar
        For i = 0 To 31
            If ((bit And 1) = 1) Then
                iLen = iLen + 1
            End If
            bit = bit >> 1
            If bit = 0 Then Exit For
        Next

        ' The result always holds one element; if the mask is 0, no bit matches and it keeps the
        ' default Char value.
        ReDim [cChar](0)

        ' Each set bit overwrites element 0, so the highest set bit wins. The loop stops as soon
        ' as the shifted mask reaches 0.
        For i = 0 To 31
            If ((iChar And 1) = 1) Then
                [cChar](0) = Chr(65 + i)
            End If
            iChar = iChar >> 1
            If iChar = 0 Then Exit For
        Next

        Return [cChar]
    End Function
#End Region


    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim I As Integer

        g_Log.Print(LL_INFO, "Form1_Load -------------------------------------------")

        Label2.Text = g_OSVersion
        ' The path of the USB info file is built under g_DataPath.
        m_strUSBInfoFile = String.Format("{0}\aaa.txt", g_DataPath)

        LoadExceptionData()

        Call InitButton()

        Call CloseExplorerWindow()

        ' With no locations, the reference menu item is disabled.
        If GetLocationCount() = 0 Then
            参照OToolStripMenuItem.Enabled = False
        End If
        Call LoadInfoDB(g_ServerName, g_ShareName, "")

        ' ReDim with an upper bound of 3 gives each of the MAX_PC_DATA entries four HDD slots and
        ' four MAC slots.
        For I = 0 To MAX_PC_DATA - 1
            ReDim m_dtPCInfo(I).sHDD(3)
            ReDim m_dtPCInfo(I).sMAC(3)
        Next

        解除キー作成ToolStripMenuItem.Visible = False

        ' Clears the arrival mask before any WM_DEVICECHANGE arrivals are ORed in.
        m_iDeviceAdd = 0

        ドライブ情報の更新DToolStripMenuItem.Visible = False

    End Sub

    Private Sub Form1_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Closed

        ' Saving uses the server and share held in m_SelectDB, not the g_ServerName and
        ' g_ShareName passed to LoadInfoDB at load.
        Call SaveInfoDB(m_SelectDB.m_strServer, m_SelectDB.m_strShare)

        g_Log.Print(LL_INFO, "------------------------------------------- Form1_Closed")
    End Sub

    Private Sub 最新の情報に更新RToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles USBメモリ情報の更新ToolStripMenuItem.Click
        Call GetSystemInfo()
    End Sub

    Private Sub ドライブ情報の更新DToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ドライブ情報の更新DToolStripMenuItem.Click
        Call GetDriveInfo()
    End Sub

    Private Sub 使用禁止を解くUToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 使用禁止を解くUToolStripMenuItem.Click
        Call available()
    End Sub

    Private Sub 解除キー作成ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 解除キー作成ToolStripMenuItem.Click
        Call MakeCancelkey()

        Call GetSystemInfo()
    End Sub

    Private Sub 閉じるCToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 閉じるCToolStripMenuItem.Click

        Me.Close()
    End Sub

    Private Sub 変更EToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 変更EToolStripMenuItem.Click
        Dim FORM4 As Form4
        Dim strLogonUser As String
        Dim strLogonDom As String

        FORM4 = New Form4()
        FORM4.m_iMode = 1
        FORM4.m_strID = m_SelectUSBID
        ' ListView3 rows are read by fixed index: 0 purchase, 1 to 3 maker, model and number, 4 type,
        ' 5 user, 6 function, 7 logon user and domain in one string, 8 start date and 9 end date.
        ' Reordering the rows breaks this handler and ButtonUser_Click.
        FORM4.m_strMaker = ListView3.Items(1).SubItems(1).Text
        FORM4.m_strModel = ListView3.Items(2).SubItems(1).Text
        FORM4.m_strNum = ListView3.Items(3).SubItems(1).Text
        FORM4.m_iType = TypeToInt(ListView3.Items(4).SubItems(1).Text)
        FORM4.m_strPurchase = ListView3.Items(0).SubItems(1).Text
        FORM4.m_strUser = ListView3.Items(5).SubItems(1).Text

        strLogonUser = ""
        strLogonDom = ""
        Call SplitLogonData(ListView3.Items(7).SubItems(1).Text, strLogonUser, strLogonDom)
        FORM4.m_iFunction = FunctionToInt(ListView3.Items(6).SubItems(1).Text)
        FORM4.m_strLogonUser = strLogonUser
        FORM4.m_strLogonDom = strLogonDom

        ' Only on OK are rows 0 to 4, 6 and 7 rewritten and DB_USBData called. Row 5 (user) is
        ' read into Form4 but not written back here.
        If FORM4.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ListView3.Items(1).SubItems(1).Text = FORM4.m_strMaker
            ListView3.Items(2).SubItems(1).Text = FORM4.m_strModel
            ListView3.Items(3).SubItems(1).Text = FORM4.m_strNum
            ListView3.Items(4).SubItems(1).Text = TypeToString(FORM4.m_iType)
            ListView3.Items(0).SubItems(1).Text = FORM4.m_strPurchase
            ListView3.Items(6).SubItems(1).Text = FunctionToString(FORM4.m_iFunction)
            ListView3.Items(7).SubItems(1).Text = MakeLogonUser(FORM4.m_strLogonUser, FORM4.m_strLogonDom)

            Call DB_USBData()
        End If

    End Sub

    Private Sub ツールTToolStripMenuItem_DropDownOpened(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ツールTToolStripMenuItem.DropDownOpened

        ' Outside extended mode, these items keep whatever Enabled state they already had.
        If g_bExtendMode Then
            個人PC情報PToolStripMenuItem.Enabled = IIf(m_nPCInfo > 0, True, False)
            USBメモリ情報の更新ToolStripMenuItem.Enabled = IIf(ComboDrive.Text = "", False, True)
        End If
    End Sub

    Private Sub ButtonInit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonInit.Click
        Dim strDrive As String
        Dim b As Boolean

        strDrive = ComboDrive.Text
        ' Nothing happens when no drive is selected or CheckUSB fails.
        If strDrive = "" Then Exit Sub

        If CheckUSB() = False Then Exit Sub

        b = InitUSB()

        ' The refresh runs whether or not InitUSB succeeded; only the completion message depends
        ' on its result.
        Call GetSystemInfo()

        Me.Cursor = Cursors.Default

        If b = True Then
            wbMessageBox("「USBメモリの初期化」を終了しました。", g_APPName, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

    End Sub

    Private Sub ButtonLet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonLet.Click

        ' Refreshes only when LetThisMAC reports success; the cursor is reset either way.
        If LetThisMAC() Then
            Call GetSystemInfo()
        End If

        Me.Cursor = Cursors.Default
    End Sub

    Private Sub ButtonReturn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonReturn.Click

        ' ReturnUSB's result is not checked, so the refresh always follows.
        Call ReturnUSB()

        Call GetSystemInfo()

        Me.Cursor = Cursors.Default
    End Sub

    Private Sub ButtonUser_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonUser.Click
        Dim FORM4 As Form4
        Dim iFunction As Integer
        Dim filename As String
        Dim strDrive As String
        Dim strName As String
        Dim strDateS As String
        Dim strDateE As String
        Dim strLogonUser As String
        Dim strLogonDom As String

        strDrive = ComboDrive.Text
        If strDrive = "" Then Exit Sub

        strName = ""

        FORM4 = New Form4()
        FORM4.m_OyaForm1 = Me

        ' Mode 4 and the back-reference through m_OyaForm1 give Form4 access to this form. The
        ' dates come from rows 8 and 9.
        FORM4.m_iMode = 4
        FORM4.m_strPurchase = ListView3.Items(0).SubItems(1).Text
        FORM4.m_strID = m_SelectUSBID

        FORM4.m_strMaker = ListView3.Items(1).SubItems(1).Text
        FORM4.m_strModel = ListView3.Items(2).SubItems(1).Text
        FORM4.m_strNum = ListView3.Items(3).SubItems(1).Text
        FORM4.m_iType = TypeToInt(ListView3.Items(4).SubItems(1).Text)

        FORM4.m_strUser = ListView3.Items(5).SubItems(1).Text

        FORM4.m_iFunction = FunctionToInt(ListView3.Items(6).SubItems(1).Text)

        strLogonUser = ""
        strLogonDom = ""
        Call SplitLogonData(ListView3.Items(7).SubItems(1).Text, strLogonUser, strLogonDom)
        FORM4.m_iFunction = FunctionToInt(ListView3.Items(6).SubItems(1).Text)
        FORM4.m_strLogonUser = strLogonUser
        FORM4.m_strLogonDom = strLogonDom

        FORM4.m_strUseDateS = ListView3.Items(8).SubItems(1).Text
        FORM4.m_strUseDateE = ListView3.Items(9).SubItems(1).Text

        ' Cancelling leaves the drive, the database and the shared settings file untouched.
        If FORM4.ShowDialog() <> Windows.Forms.DialogResult.OK Then
            FORM4 = Nothing
            Exit Sub
        End If

        strName = FORM4.m_strUser
        strDateS = FORM4.m_strUseDateS
        strDateE = FORM4.m_strUseDateE
        iFunction = FORM4.m_iFunction
        strLogonUser = FORM4.m_strLogonUser
        strLogonDom = FORM4.m_strLogonDom
        FORM4 = Nothing


        ' The wbUSBSys folder is created if missing and marked Hidden and System. Any exception is
        ' swallowed, so the save below is still attempted.
        Try
            Dim newDirectory As String
            newDirectory = String.Format("{0}\wbUSBSys", strDrive)
            If Not System.IO.Directory.Exists(newDirectory) Then
                System.IO.Directory.CreateDirectory(newDirectory)
            End If

            Dim dirInfo As System.IO.DirectoryInfo = _
                  New System.IO.DirectoryInfo(newDirectory)

            dirInfo.Attributes = dirInfo.Attributes Or _
                System.IO.FileAttributes.Hidden Or System.IO.FileAttributes.System

        Catch ex As Exception
        End Try

        ' The chosen user name and end date are kept in form fields before SaveSystemInfo writes
        ' the drive's data file.
        m_strUserName = strName
        m_strUseDate = strDateE

        filename = String.Format("{0}\{1}", strDrive, "wbUSBSys\eee.dat")
        ' The database record is updated only when the file on the drive was saved.
        If SaveSystemInfo(filename) = True Then

            DB_SetUserName3(m_SelectUSBID, strName, strDateS, strDateE, iFunction, strLogonUser, strLogonDom)
        End If

        Call GetSystemInfo()

        ' Setting6.dat sits in the Env folder of the selected database share; the step is skipped
        ' when the file does not exist.
        filename = String.Format("\\{0}\{1}\Env\Setting6.dat", m_SelectDB.m_strServer, m_SelectDB.m_strShare)
        If System.IO.File.Exists(filename) = True Then

            ' The section name is the MD5 of the upper-cased USB ID. An empty hash result skips
            ' the write.
            Dim strHash = makeMD5(m_SelectUSBID.ToUpper)
            If strHash <> "" Then
                ' In the Win32 profile API, a Nothing key deletes the whole section. The following
                ' call with all arguments null flushes the cached file to disk.
                WritePrivateProfileString(strHash, Nothing, Nothing, filename)
                WritePrivateProfileString(vbNullString, vbNullString, vbNullString, filename)
            End If
        End If

        Me.Cursor = Cursors.Default

    End Sub

    Private Sub ButtonOut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOut.Click
        ' Explorer windows are closed before RemoveDrive is called.
        Call CloseExplorerWindow()

        Call RemoveDrive()

        Me.Cursor = Windows.Forms.Cursors.Default
    End Sub

    Private Sub ComboDrive_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboDrive.SelectedIndexChanged
        ' Every selection change in the drive combo goes through SelectDrive.
        Call SelectDrive()
    End Sub

End Class

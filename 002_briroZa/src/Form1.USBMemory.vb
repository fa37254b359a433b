Imports System.IO
Imports System.Runtime.InteropServices

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region " 型"
    ' DBコネクション情報
    Private Structure _SelectDB
        ''' <summary>
        ''' Holds the server, share and database path of the location now open. RefLocation_Click
        ''' reads the server and share back so it can save them before switching and reopen them if
        ''' the new location fails.
        ''' </summary>
        Dim m_strServer As String
        Dim m_strShare As String
        Dim m_strDBPath As String
    End Structure

    ' 個人PC情報（eee.dat と aaa.dat の1台分）
    Public Structure PCDATA2
        ''' <summary>
        ''' Counted into m_nOKPC and the PCs column. SaveSystemInfo writes it as 1 or 0, and
        ''' LoadPCInfo reads it back as true only for exactly 1.
        ''' </summary>
        Dim bAllow As Boolean
        Dim sDate As String
        Dim sPCName As String
        Dim sSID As String
        Dim sAntiVirus As String
        Dim sRestrict As String
        Dim sOS As String
        Dim sBIOS As String
        ''' <summary>
        ''' Both arrays have four slots, indexed 0 to 3 from the keys HDD1..HDD4 and MAC1..MAC4.
        ''' ClearPCInfo and LetThisMAC size them with ReDim (3), and SaveSystemInfo indexes all four
        ''' slots of every used entry.
        ''' </summary>
        Dim sHDD() As String
        Dim sMAC() As String
    End Structure

    ''' <summary>
    ''' Sequential layout keeps the fields in declaration order, so the structure matches the native
    ''' device-broadcast header when it is marshaled from a message pointer.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Private Structure DEV_BROADCAST_HDR
        Public dbch_size As Integer
        Public dbch_devicetype As Integer
        Public dbch_reserved As Integer
    End Structure

    ''' <summary>
    ''' In the Win32 volume broadcast, dbcv_unitmask has one bit per drive letter, with bit 0 for A:
    ''' and bit 4 for E:.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Private Structure DEV_BROADCAST_VOLUME
        Public dbcv_size As Integer
        Public dbcv_devicetype As Integer
        Public dbcv_reserved As Integer
        Public dbcv_unitmask As Integer
        Public dbcv_flags As Short
    End Structure
#End Region

    ' USBメモリの wbUSBSys 内で、サイズを ggg.dat に記録するシステムファイル
    Private Const SYSTEM_LIST_FILE As String = "wbUSBSys\ggg.dat"
    ''' <summary>
    ''' Byte length of the user-name file written by SaveSystemInfo. Bytes 0 to 119 hold the
    ''' reversed name, byte 120 holds its length, and the remaining bytes stay zero.
    ''' </summary>
    Private Const INFO_FILE_SIZE As Integer = 132
    ' 参照: 切替先の場所
    Friend m_RefMenu As ContextMenuStrip = Nothing

#Region " 場所の読込・保存"
    ''' <summary>
    ''' Records server, share and path only after Module2 has opened the location into m_cn, so a
    ''' failed open leaves m_SelectDB as it was. An empty strFile selects INFO_DB under
    ''' g_DataPath\Data. Both change flags are reset, and the PC limit and file size are copied from
    ''' g_iMAX_PC and g_iFileSize at this point.
    ''' </summary>
    Private Function LoadInfoDB(ByVal strServer As String, ByVal strShare As String, ByVal strFile As String) As Boolean
        If Not Module2.LoadInfoDB(strServer, strShare, strFile, m_cn) Then Return False
        m_SelectDB.m_strServer = strServer
        m_SelectDB.m_strShare = strShare
        m_SelectDB.m_strDBPath = IIf(strFile = "", String.Format("{0}\Data\{1}", g_DataPath, INFO_DB), strFile)
        m_bChangeDB = False
        m_bChangeLetUSB = False
        m_nMAXPC = g_iMAX_PC
        m_iFileSize = g_iFileSize
        Return True
    End Function

    ''' <summary>
    ''' Does nothing when no connection is open. The two change flags are OR-ed so Module2 learns
    ''' whether anything was written since the last load. DoEvents lets LblMsg2 paint before the
    ''' save blocks the UI thread.
    ''' </summary>
    Private Sub SaveInfoDB(ByVal strServer As String, ByVal strShare As String)
        If IsNothing(m_cn) Then Exit Sub
        LblMsg2.Visible = True
        Application.DoEvents()
        Module2.SaveInfoDB(strServer, strShare, m_cn, m_bChangeDB Or m_bChangeLetUSB)
        LblMsg2.Visible = False
    End Sub

    Private Sub 参照OToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 参照OToolStripMenuItem.Click
        ' The menu is built for the current group, or for MY_GROUP when no group is chosen yet.
        ' Each item's Tag carries the array that RefLocation_Click reads back.
        m_RefMenu = NewLocationMenu(IIf(m_strGroup = "", MY_GROUP, m_strGroup), AddressOf RefLocation_Click)
        m_RefMenu.Show(Me, New Point(12, MenuStrip1.Bottom))
    End Sub

    Private Sub RefLocation_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The Tag holds {group, server, share}. s(0) becomes the group only when the new location
        ' opens.
        Dim s() As String = CType(sender, ToolStripItem).Tag
        Dim old() As String = {m_strGroup, m_SelectDB.m_strServer, m_SelectDB.m_strShare}
        ' The current location is saved before switching so that its changes are written while
        ' m_cn still points at it.
        Call SaveInfoDB(m_SelectDB.m_strServer, m_SelectDB.m_strShare)
        ' The location that cannot be opened leaves the screen on the one it came from.
        If LoadInfoDB(s(1), s(2), "") Then
            m_strGroup = s(0)
        Else
            ' m_strGroup is left unchanged here, so the group stays paired with the old server and
            ' share.
            LoadInfoDB(old(1), old(2), "")
        End If
        ' Redraws the state of the selected drive against whichever location is now open.
        Call GetSystemInfo()
    End Sub
#End Region

#Region " 画面"
    Private Sub Form1_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Enumerates USB drives once the window is visible. GetDriveInfo ends by selecting a drive
        ' or by calling SelectDrive, which fills the rest of the screen.
        Call GetDriveInfo()
    End Sub

    ' USBメモリのルートに置いてよい名前（Setting4.ini [exception]）
    Private Sub LoadExceptionData()
        ' Reads keys file-1 to file-20 and stops at the first empty value, so a missing file-3
        ' hides file-4 onward. The array feeds IsAllowedName, and an empty array allows no extra
        ' names.
        Dim strFile As String = String.Format("\\{0}\{1}\Env\Setting4.ini", g_ServerName, g_ShareName)
        Dim sb As New System.Text.StringBuilder(1024)
        Dim list As New List(Of String)
        For i As Integer = 1 To 20
            ' The empty default makes a missing key return an empty string, which ends the loop.
            GetPrivateProfileString("exception", String.Format("file-{0}", i), "", sb, sb.Capacity, strFile)
            If sb.ToString = "" Then Exit For
            list.Add(sb.ToString)
        Next
        m_ExceptionData = list.ToArray
    End Sub

    Private Sub InitButton()
        ' Used when no drive is selected. It disables every action button, shows LblMsg, and ties
        ' the personal-PC menu to g_bExtendMode.
        ButtonInit.Enabled = False
        ButtonUser.Enabled = False
        ButtonLet.Enabled = False
        ButtonReturn.Enabled = False
        ButtonOut.Enabled = False
        LblMsg.Visible = True
        個人PC情報PToolStripMenuItem.Visible = g_bExtendMode
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ListBox1.Items.Clear()
    End Sub

    ' WndProc が数えた挿入・取り出しの後の更新
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' The timer is one-shot and disables itself first, so several device messages counted
        ' before it fires cause a single refresh. After the rescan it reselects the first
        ' character returned by GetDriveLetter plus a colon, for example E:, but only when WMI
        ' lists that drive.
        Timer1.Enabled = False
        Dim strAdd As String = ""
        If m_iDeviceAdd <> 0 Then strAdd = GetDriveLetter(m_iDeviceAdd)(0) & ":"
        ' Cleared before the rescan so that a later tick reselects only a newly added drive.
        m_iDeviceAdd = 0
        Call GetDriveInfo()
        If strAdd <> "" AndAlso ComboDrive.Items.Contains(strAdd) Then ComboDrive.SelectedItem = strAdd
    End Sub

    Private Sub 個人PC情報PToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 個人PC情報PToolStripMenuItem.Click
        ' FormD is given this form through its form field and is shown modally.
        Dim f As New FormD
        f.form = Me
        f.ShowDialog(Me)
    End Sub
#End Region

#Region " ドライブ"
    ' 挿されているUSBメモリ（ドライブ、ID、メーカー、モデル）を WMI で調べる
    Private Sub GetDriveInfo()
        ' The current selection is kept so it can be restored after both lists are rebuilt.
        Dim strSelect As String = ComboDrive.Text
        ComboDrive.Items.Clear()
        ListView2.Items.Clear()
        Try
            ' Uses late-bound WMI scripting. Each USB disk is followed through its partitions to
            ' its logical disks, so a stick with two partitions yields two rows that share the
            ' same serial, maker and model.
            Dim locator As Object = CreateObject("WbemScripting.SWbemLocator")
            Dim service As Object = locator.ConnectServer(".", "root\cimv2")
            For Each drive As Object In service.ExecQuery("SELECT * FROM Win32_DiskDrive WHERE InterfaceType='USB'")
                For Each part As Object In service.ExecQuery("ASSOCIATORS OF {Win32_DiskDrive.DeviceID='" & drive.DeviceID & "'} WHERE AssocClass = Win32_DiskDriveToDiskPartition")
                    For Each disk As Object In service.ExecQuery("ASSOCIATORS OF {Win32_DiskPartition.DeviceID='" & part.DeviceID & "'} WHERE AssocClass = Win32_LogicalDiskToPartition")
                        Dim item As New ListViewItem(CStr(disk.DeviceID))
                        ' Appending "" turns a Null WMI property into an empty string before Trim.
                        item.SubItems.Add(Trim(drive.SerialNumber & ""))
                        item.SubItems.Add(Trim(drive.Manufacturer & ""))
                        item.SubItems.Add(Trim(drive.Model & ""))
                        ListView2.Items.Add(item)
                        ComboDrive.Items.Add(item.Text)
                    Next
                Next
            Next
        Catch ex As Exception
            ' A WMI failure is logged, and any rows added before it stay in the lists.
            g_Log.Print(LL_ERR, " *Form1::GetDriveInfo() {0}", ex.Message)
        End Try

        ' When neither the old drive nor any other drive is present, nothing can be selected, so
        ' SelectDrive is called directly to clear the ID and state panels.
        If ComboDrive.Items.Contains(strSelect) Then
            ComboDrive.SelectedItem = strSelect
        ElseIf ComboDrive.Items.Count > 0 Then
            ComboDrive.SelectedIndex = 0
        Else
            Call SelectDrive()
        End If
    End Sub

    ''' <summary>
    ''' Looks up the combo text in ListView2 and copies the ID, maker and model. If several rows
    ''' match, the last one wins. No match leaves all three empty, and GetSystemInfo then treats the
    ''' memory by that empty ID.
    ''' </summary>
    Private Sub SelectDrive()
        m_SelectUSBID = ""
        m_SelectUSBMaker = ""
        m_SelectUSBModel = ""
        For Each item As ListViewItem In ListView2.Items
            If item.Text = ComboDrive.Text Then
                m_SelectUSBID = item.SubItems(1).Text
                m_SelectUSBMaker = item.SubItems(2).Text
                m_SelectUSBModel = item.SubItems(3).Text
            End If
        Next
        TxtUSBID.Text = m_SelectUSBID
        Call GetSystemInfo()
    End Sub

    ''' <summary>
    ''' iResult starts at -1, so a missing Win32_Volume or an exception counts as failure.
    ''' Dismount(False, True) takes each volume with that letter offline without forcing it. Only
    ''' the WMI success code 0 logs the removal at the top of ListBox1 and rebuilds the drive list.
    ''' </summary>
    Private Sub RemoveDrive()
        Dim strDrive As String = ComboDrive.Text
        Dim iResult As Integer = -1
        If strDrive = "" Then Exit Sub
        Me.Cursor = Cursors.WaitCursor
        Try
            Dim locator As Object = CreateObject("WbemScripting.SWbemLocator")
            Dim service As Object = locator.ConnectServer(".", "root\cimv2")
            For Each vol As Object In service.ExecQuery("SELECT * FROM Win32_Volume WHERE DriveLetter='" & strDrive & "'")
                iResult = vol.Dismount(False, True)
            Next
        Catch ex As Exception
            g_Log.Print(LL_ERR, " *Form1::RemoveDrive() {0} {1}", strDrive, ex.Message)
        End Try
        If iResult = 0 Then
            ListBox1.Items.Insert(0, String.Format("取り出し -- {0}", strDrive))
            Call GetDriveInfo()
        Else
            wbMessageBox("USBメモリを取り出せませんでした。", g_APPName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub
#End Region

#Region " USBメモリの状態"
    ' 選んだUSBメモリのシステムファイル・個人用データ・登録情報を表示する
    Private Sub GetSystemInfo()
        ' Every call first clears the per-drive state, so nothing from a previously selected drive
        ' survives. With no drive, it disables the buttons and stops.
        Dim strDrive As String = ComboDrive.Text

        ListView1.Items.Clear()
        Call ClearPCInfo()
        m_strUserName = ""
        m_strUseDate = ""
        If strDrive = "" Then
            Call InitButton()
            Exit Sub
        End If
        LblMsg.Visible = False

        ' CheckSystemFiles returns false both for a missing folder and for a size mismatch. The
        ' folder test on the next line tells the two cases apart.
        Dim bSystem As Boolean = CheckSystemFiles(strDrive)
        Dim strState As String = "未初期化"
        If Directory.Exists(String.Format("{0}\wbUSBSys", strDrive)) Then strState = IIf(bSystem, "正常", "異常")
        AddUSBState(0, "システム", strState)
        AddUSBState(0, "不要なファイル", IIf(GetNeedlessEntries(strDrive).Count = 0, "なし", "あり"))
        ' LoadPCInfo must run before the user and 個人PC rows. It sets m_strUserName and m_nOKPC;
        ' for example, two allowed PCs out of three with m_nMAXPC 3 shows "2 / 3".
        Call LoadPCInfo(strDrive)
        AddUSBState(0, "使用者", LoadUserName(String.Format("{0}\{1}", strDrive, USERNAME_FILE)))
        AddUSBState(0, "個人PC", String.Format("{0} / {1}", m_nOKPC, m_nMAXPC))
        AddUSBState(1, "データ領域", IIf(File.Exists(String.Format("{0}\wbUSBData", strDrive)), "あり", "なし"))

        Call DispUSBInfo()

        ' m_bFindUSBKey and ListView3.Tag are read after DispUSBInfo has run. User entry needs a
        ' registered memory that is not marked NG and has intact system files. Lending also needs
        ' the user name read by LoadPCInfo.
        Dim bReady As Boolean = m_bFindUSBKey AndAlso ListView3.Tag <> "NG" AndAlso bSystem
        ButtonInit.Enabled = True
        ButtonOut.Enabled = True
        ButtonUser.Enabled = bReady
        ButtonLet.Enabled = bReady AndAlso m_strUserName <> ""
        ButtonReturn.Enabled = m_bFindUSBKey
    End Sub

    ''' <summary>
    ''' iGroup indexes ListView1.Groups, so that list view must define groups 0 and 1.
    ''' </summary>
    Private Sub AddUSBState(ByVal iGroup As Integer, ByVal strName As String, ByVal strState As String)
        Dim item As New ListViewItem(strName, ListView1.Groups(iGroup))
        item.SubItems.Add(strState)
        ListView1.Items.Add(item)
    End Sub

    ' ggg.dat に書かれたファイルが、書かれたサイズのままあるか（クライアントの確認と同じ）
    Private Function CheckSystemFiles(ByVal strDrive As String) As Boolean
        ' Each line is name,size, with the name relative to wbUSBSys; lines that do not split into
        ' exactly two parts are skipped. A missing file, or one listed as 4096 bytes that is now
        ' 4100, returns false. A list with no valid lines passes.
        Dim strFile As String = String.Format("{0}\{1}", strDrive, SYSTEM_LIST_FILE)
        If Not File.Exists(strFile) Then Return False
        Try
            For Each strLine As String In File.ReadAllLines(strFile, System.Text.Encoding.GetEncoding("shift_jis"))
                Dim token() As String = strLine.Split(","c)
                If token.Length <> 2 Then Continue For
                Dim info As New FileInfo(String.Format("{0}\wbUSBSys\{1}", strDrive, token(0)))
                ' CLng throws on a non-numeric size, and the Catch then reports the system files
                ' as abnormal.
                If Not info.Exists OrElse info.Length <> CLng(token(1)) Then Return False
            Next
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    ' ルートにあってクライアントが許さないファイル・フォルダ
    Private Function GetNeedlessEntries(ByVal strDrive As String) As List(Of String)
        ' Looks only at the top level of the drive root, comparing names without case. Folders
        ' other than wbUSBSys and System Volume Information, and files other than wbUSBSys.exe and
        ' wbUSBData, are returned unless m_ExceptionData lists them. InitUSB deletes everything
        ' returned.
        Dim list As New List(Of String)
        Dim strRoot As String = strDrive & "\"
        If Not Directory.Exists(strRoot) Then Return list
        For Each strPath As String In Directory.GetDirectories(strRoot)
            If Not IsAllowedName(Path.GetFileName(strPath), "wbUSBSys", "System Volume Information") Then list.Add(strPath)
        Next
        For Each strPath As String In Directory.GetFiles(strRoot)
            If Not IsAllowedName(Path.GetFileName(strPath), "wbUSBSys.exe", "wbUSBData") Then list.Add(strPath)
        Next
        Return list
    End Function

    ''' <summary>
    ''' The fixed names are checked first. Until m_ExceptionData is loaded, only the fixed names
    ''' count as allowed.
    ''' </summary>
    Private Function IsAllowedName(ByVal strName As String, ByVal ParamArray allowed() As String) As Boolean
        For Each s As String In allowed
            If String.Compare(strName, s, True) = 0 Then Return True
        Next
        If m_ExceptionData Is Nothing Then Return False
        For Each s As String In m_ExceptionData
            If String.Compare(strName, s, True) = 0 Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Resets all MAX_PC_DATA slots, not just the used ones, and gives each slot four empty HDD and
    ''' MAC entries so later code can index 0 to 3. m_dtPCInfo needs at least MAX_PC_DATA elements.
    ''' </summary>
    Private Sub ClearPCInfo()
        For i As Integer = 0 To MAX_PC_DATA - 1
            m_dtPCInfo(i) = New PCDATA2
            ReDim m_dtPCInfo(i).sHDD(3)
            ReDim m_dtPCInfo(i).sMAC(3)
        Next
        m_nPCInfo = 0
        m_nOKPC = 0
        m_nEntryPC = 0
    End Sub

    ' eee.dat（使用者・期限・個人PC）と aaa.dat（個人PCのMAC）を m_dtPCInfo に読む
    Private Sub LoadPCInfo(ByVal strDrive As String)
        ' i stays -1 until the first [PC] line, so User and UseDate are taken only before any
        ' section. Each [PC] line moves to the next slot. Lines without = yield an empty key,
        ' which matches no case and is ignored.
        Dim i As Integer = -1
        For Each strLine As String In ReadSystemFile(String.Format("{0}\{1}", strDrive, PCLIST_FILE2))
            Dim strValue As String = ""
            Dim strKey As String = SplitKey(strLine, strValue)
            If strLine = "[PC]" Then
                ' With MAX_PC_DATA 5, i runs 0 to 4 on the first five [PC] lines. The sixth finds
                ' i = 4 and stops reading, so any further PCs are dropped.
                If i >= MAX_PC_DATA - 1 Then Exit For
                i += 1
                Continue For
            End If
            If i < 0 Then
                If strKey = "User" Then m_strUserName = strValue
                If strKey = "UseDate" Then m_strUseDate = strValue
                Continue For
            End If
            With m_dtPCInfo(i)
                Select Case strKey
                    Case "Allow" : .bAllow = (strValue = "1")
                    Case "Date" : .sDate = strValue
                    Case "PCName" : .sPCName = strValue
                    Case "SID" : .sSID = strValue
                    Case "AntiVirus" : .sAntiVirus = strValue
                    Case "Restrict" : .sRestrict = strValue
                    Case "OS" : .sOS = strValue
                    Case "BIOS" : .sBIOS = strValue
                    ' HDD3 gives index 2. Only HDD1 to HDD4 reach this case, so the index stays
                    ' within 0 to 3.
                    Case "HDD1", "HDD2", "HDD3", "HDD4" : .sHDD(CInt(strKey.Substring(3)) - 1) = strValue
                End Select
            End With
        Next
        ' Number of [PC] sections read. m_nEntryPC keeps this loaded count while LetThisMAC may
        ' raise m_nPCInfo.
        m_nPCInfo = i + 1
        m_nEntryPC = m_nPCInfo

        i = -1
        ' The MAC file pairs with PCs by section order only: its n-th [PC] fills slot n. Sections
        ' past m_nPCInfo, and keys not matching MAC1 to MAC4, are ignored.
        For Each strLine As String In ReadSystemFile(String.Format("{0}\{1}", strDrive, MACLIST_FILE))
            Dim strValue As String = ""
            Dim strKey As String = SplitKey(strLine, strValue)
            If strLine = "[PC]" Then
                i += 1
            ElseIf i >= 0 AndAlso i < m_nPCInfo AndAlso strKey Like "MAC[1-4]" Then
                m_dtPCInfo(i).sMAC(CInt(strKey.Substring(3)) - 1) = strValue
            End If
        Next
        ' Only allowed PCs are counted. The count starts from the zero that ClearPCInfo set.
        For i = 0 To m_nPCInfo - 1
            If m_dtPCInfo(i).bAllow Then m_nOKPC += 1
        Next
    End Sub

    ' 固定長（m_iFileSize、残りは0）のシステムファイルの行
    Private Function ReadSystemFile(ByVal strFile As String) As String()
        ' The files are zero-padded to a fixed size, so the text is cut at the first NUL before it
        ' is split into CRLF lines, and empty lines are dropped. A missing or unreadable file
        ' yields no lines, which LoadPCInfo reads as no user and no PCs.
        Try
            If Not File.Exists(strFile) Then Return New String() {}
            Dim strText As String = System.Text.Encoding.GetEncoding("shift_jis").GetString(File.ReadAllBytes(strFile))
            Return strText.Split(ChrW(0))(0).Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
        Catch ex As Exception
            g_Log.Print(LL_ERR, " *Form1::ReadSystemFile() {0} {1}", strFile, ex.Message)
            Return New String() {}
        End Try
    End Function

    Private Function SplitKey(ByVal strLine As String, ByRef strValue As String) As String
        ' Splits at the first =, so values may contain =: A=b=c gives key A and value b=c. With no
        ' =, it returns an empty key and leaves strValue as passed.
        Dim i As Integer = strLine.IndexOf("="c)
        If i < 0 Then Return ""
        strValue = strLine.Substring(i + 1)
        Return strLine.Substring(0, i)
    End Function
#End Region

#Region " USBメモリへの書き込み"
    ' eee.dat、aaa.dat、Info.dat を m_strUserName、m_strUseDate、m_dtPCInfo から書く
    Private Function SaveSystemInfo(ByVal filename As String) As Boolean
        ' Rebuilds both lists completely from memory, writing one [PC] section per used slot in
        ' slot order. The n-th section of each file therefore still pairs up when LoadPCInfo reads
        ' them back.
        Dim strDrive As String = ComboDrive.Text
        Dim sbPC As New System.Text.StringBuilder
        Dim sbMAC As New System.Text.StringBuilder
        sbPC.AppendFormat("User={0}{1}UseDate={2}{1}", m_strUserName, vbCrLf, m_strUseDate)
        For i As Integer = 0 To m_nPCInfo - 1
            With m_dtPCInfo(i)
                sbPC.Append("[PC]" & vbCrLf)
                sbPC.AppendFormat("Allow={0}{1}Date={2}{1}PCName={3}{1}SID={4}{1}AntiVirus={5}{1}Restrict={6}{1}OS={7}{1}BIOS={8}{1}", _
                                  IIf(.bAllow, "1", "0"), vbCrLf, .sDate, .sPCName, .sSID, .sAntiVirus, .sRestrict, .sOS, .sBIOS)
                sbMAC.Append("[PC]" & vbCrLf)
                For j As Integer = 0 To 3
                    sbPC.AppendFormat("HDD{0}={1}{2}", j + 1, .sHDD(j), vbCrLf)
                    sbMAC.AppendFormat("MAC{0}={1}{2}", j + 1, .sMAC(j), vbCrLf)
                Next
            End With
        Next

        Try
            ' The folder may be missing on a fresh memory, so it is created before anything is
            ' written into it.
            Directory.CreateDirectory(String.Format("{0}\wbUSBSys", strDrive))
            ' The PC list goes to the caller's path and the MAC list always goes to MACLIST_FILE.
            ' A size overflow returns before the user-name file is written.
            If Not WriteSystemFile(filename, sbPC.ToString) Then Return False
            If Not WriteSystemFile(String.Format("{0}\{1}", strDrive, MACLIST_FILE), sbMAC.ToString) Then Return False

            ' Info.dat: LoadUserName の形（0～119 は UTF-16 の名前を偶数位置に置いて逆順、120 は長さ）
            Dim strName As String = Strings.Left(m_strUserName, 30)
            ' Example: the name AB fills chars as A, NUL, B, NUL and then zeros. As UTF-16 these
            ' 60 chars are 120 bytes, which are stored reversed in bytes 0 to 119.
            Dim chars(59) As Char
            For i As Integer = 0 To 29
                If i < strName.Length Then chars(i * 2) = strName(i)
            Next
            Dim byInfo() As Byte = System.Text.Encoding.Unicode.GetBytes(chars)
            Dim byAry(INFO_FILE_SIZE - 1) As Byte
            For i As Integer = 0 To 119
                byAry(119 - i) = byInfo(i)
            Next
            ' Stores the character count, which Left caps at 30. Bytes 121 to 131 stay zero.
            byAry(120) = CByte(strName.Length)
            File.WriteAllBytes(String.Format("{0}\{1}", strDrive, USERNAME_FILE), byAry)
        Catch ex As Exception
            g_Log.Print(LL_ERR, " *Form1::SaveSystemInfo() {0} {1}", filename, ex.Message)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Writes each system file at exactly m_iFileSize bytes, the text followed by zeros, which
    ''' ReadSystemFile cuts at. Text whose Shift_JIS length exceeds that size is refused with a
    ''' message rather than truncated. For example, 300 bytes of text with m_iFileSize 1024 gives a
    ''' 1024-byte file ending in 724 zero bytes.
    ''' </summary>
    Private Function WriteSystemFile(ByVal strFile As String, ByVal strText As String) As Boolean
        Dim byText() As Byte = System.Text.Encoding.GetEncoding("shift_jis").GetBytes(strText)
        If byText.Length > m_iFileSize Then
            g_Log.Print(LL_ERR, " *Form1::WriteSystemFile() {0} {1} > {2}", strFile, byText.Length, m_iFileSize)
            wbMessageBox("USBメモリに情報を書き込めません。", g_APPName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If
        Dim byAry(CInt(m_iFileSize) - 1) As Byte
        byText.CopyTo(byAry, 0)
        ' I/O errors from this write propagate to the caller, where SaveSystemInfo's Try handles
        ' them.
        File.WriteAllBytes(strFile, byAry)
        Return True
    End Function

    ' 初期化できるか: 使用禁止でない、登録数の上限内、書き込める
    Private Function CheckUSB() As Boolean
        ' A Tag of NG marks a memory that is blocked from use. The count limit applies only when
        ' the memory is not yet registered, so a registered one can be re-initialised at the
        ' limit.
        If ListView3.Tag = "NG" Then
            wbMessageBox("このUSBメモリは使用できません。", g_APPName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If
        If Not m_bFindUSBKey AndAlso GetUSBDataCount() >= g_iMAX_USB Then
            wbMessageBox("管理可能なUSBメモリの上限に達しました。", g_APPName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If

        LblMsg3.Visible = True
        Application.DoEvents()
        ' Writability is tested by creating and deleting a file at the root. A write-protected
        ' stick then fails here rather than partway through InitUSB.
        Dim strFile As String = String.Format("{0}\wbCheck.dat", ComboDrive.Text)
        Dim bWrite As Boolean = True
        Try
            File.WriteAllText(strFile, "")
            File.Delete(strFile)
        Catch ex As Exception
            g_Log.Print(LL_ERR, " *Form1::CheckUSB() {0} {1}", strFile, ex.Message)
            bWrite = False
        End Try
        LblMsg3.Visible = False
        If Not bWrite Then
            wbMessageBox("USBメモリに書き込みできません。", g_APPName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
        Return bWrite
    End Function

    ' 未登録なら登録し、ルートの不要なものを消して、システムファイルと ggg.dat を作る
    Private Function InitUSB() As Boolean
        Dim strDrive As String = ComboDrive.Text

        ' An unregistered memory is registered through Form4 first, and cancelling it returns
        ' before the drive is touched. m_iLastNum is passed in and taken back from the dialog.
        If Not m_bFindUSBKey Then
            Dim f As New Form4
            f.m_iMode = 0
            f.m_cn = m_cn
            f.m_strID = m_SelectUSBID
            f.m_strMaker = m_SelectUSBMaker
            f.m_strModel = m_SelectUSBModel
            f.m_iFunction = 1
            f.m_iLastNum = m_iLastNum
            If f.ShowDialog(Me) <> Windows.Forms.DialogResult.OK Then Return False
            m_iLastNum = f.m_iLastNum
            ' ListView3 rows are addressed by fixed index (0 purchase, 1 maker, 2 model, 3 number,
            ' 4 type, 6 function), so their order must not change.
            ListView3.Items(0).SubItems(1).Text = f.m_strPurchase
            ListView3.Items(1).SubItems(1).Text = f.m_strMaker
            ListView3.Items(2).SubItems(1).Text = f.m_strModel
            ListView3.Items(3).SubItems(1).Text = f.m_strNum
            ListView3.Items(4).SubItems(1).Text = TypeToString(f.m_iType)
            ListView3.Items(6).SubItems(1).Text = FunctionToString(f.m_iFunction)
            If Not DB_USBData() Then
                wbMessageBox("USBメモリを登録できません。", g_APPName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If
        End If

        Me.Cursor = Cursors.WaitCursor
        Try
            ' Runs only after registration succeeded. Folders are deleted recursively. A file's
            ' attributes are reset to Normal first, so a read-only file can be deleted.
            For Each strPath As String In GetNeedlessEntries(strDrive)
                If Directory.Exists(strPath) Then
                    Directory.Delete(strPath, True)
                Else
                    File.SetAttributes(strPath, FileAttributes.Normal)
                    File.Delete(strPath)
                End If
            Next
            ' wbUSBSys is marked hidden and system while keeping its existing attributes.
            Dim dirInfo As DirectoryInfo = Directory.CreateDirectory(String.Format("{0}\wbUSBSys", strDrive))
            dirInfo.Attributes = dirInfo.Attributes Or FileAttributes.Hidden Or FileAttributes.System
        Catch ex As Exception
            g_Log.Print(LL_ERR, " *Form1::InitUSB() {0} {1}", strDrive, ex.Message)
            wbMessageBox("USBメモリを初期化できません。", g_APPName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End Try

        ' 使用者と個人PCは読めた分を書き直す
        If Not SaveSystemInfo(String.Format("{0}\{1}", strDrive, PCLIST_FILE2)) Then Return False
        ' Each system file is listed by the part of its constant after the first backslash, with
        ' its current length. The list must therefore be written after the files, and
        ' CheckSystemFiles compares against these lengths.
        Dim sb As New System.Text.StringBuilder
        For Each strFile As String In New String() {USERNAME_FILE, PCLIST_FILE2, MACLIST_FILE}
            sb.AppendFormat("{0},{1}{2}", strFile.Substring(strFile.IndexOf("\") + 1), _
                            New FileInfo(String.Format("{0}\{1}", strDrive, strFile)).Length, vbCrLf)
        Next
        File.WriteAllText(String.Format("{0}\{1}", strDrive, SYSTEM_LIST_FILE), sb.ToString, System.Text.Encoding.GetEncoding("shift_jis"))
        Return True
    End Function

    ' このPCを個人PCとして USBメモリと登録情報に加える
    Private Function LetThisMAC() As Boolean
        Dim strDrive As String = ComboDrive.Text
        ' Requires both a drive and an ID for the selected memory.
        If strDrive = "" OrElse m_SelectUSBID = "" Then Return False

        Dim pc As New PCDATA2
        ReDim pc.sHDD(3)
        ReDim pc.sMAC(3)
        pc.bAllow = True
        pc.sDate = Now.ToString("yyyy/MM/dd HH:mm:ss")
        pc.sPCName = My.Computer.Name
        pc.sRestrict = IIf(g_bRestrain, g_strRestriction, "")
        Try
            Dim locator As Object = CreateObject("WbemScripting.SWbemLocator")
            Dim service As Object = locator.ConnectServer(".", "root\cimv2")
            Dim i As Integer
            ' OS and BIOS parts are joined with tabs. If a query returns several objects, the last
            ' one is kept.
            For Each o As Object In service.ExecQuery("SELECT * FROM Win32_OperatingSystem")
                pc.sOS = o.Caption & vbTab & o.Version
            Next
            For Each o As Object In service.ExecQuery("SELECT * FROM Win32_BIOS")
                pc.sBIOS = o.Manufacturer & vbTab & o.SMBIOSBIOSVersion & vbTab & o.SerialNumber
            Next
            i = 0
            ' Up to four non-USB disks and four IP-enabled adapters fill slots 0 to 3 in WMI
            ' order. The i > 3 check skips any more.
            For Each o As Object In service.ExecQuery("SELECT * FROM Win32_DiskDrive WHERE InterfaceType<>'USB'")
                If i > 3 Then Exit For
                pc.sHDD(i) = Trim(o.Model & "") & vbTab & Trim(o.SerialNumber & "")
                i += 1
            Next
            i = 0
            For Each o As Object In service.ExecQuery("SELECT * FROM Win32_NetworkAdapterConfiguration WHERE IPEnabled=True")
                If i > 3 Then Exit For
                pc.sMAC(i) = o.MACAddress & ""
                i += 1
            Next
            For Each o As Object In service.ExecQuery("SELECT * FROM Win32_UserAccount WHERE Name='" & Environment.UserName & "'")
                pc.sSID = o.SID & ""
            Next
            ' Antivirus product names are joined with tabs. A failure in any of these queries
            ' aborts the whole registration, and the drive is left unchanged.
            Dim security As Object = locator.ConnectServer(".", "root\SecurityCenter2")
            For Each o As Object In security.ExecQuery("SELECT * FROM AntiVirusProduct")
                pc.sAntiVirus &= IIf(pc.sAntiVirus = "", "", vbTab) & o.displayName
            Next
        Catch ex As Exception
            g_Log.Print(LL_ERR, " *Form1::LetThisMAC() {0}", ex.Message)
            wbMessageBox("このPCの情報を取得できません。", g_APPName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End Try

        ' 同じPCは置き換え、新しいPCは上限まで加える
        Dim iIndex As Integer = m_nPCInfo
        For i As Integer = 0 To m_nPCInfo - 1
            If String.Compare(m_dtPCInfo(i).sPCName, pc.sPCName, True) = 0 Then iIndex = i
        Next
        If iIndex = m_nPCInfo AndAlso m_nPCInfo >= m_nMAXPC Then
            wbMessageBox(String.Format("個人PCは {0} 台まで登録できます。", m_nMAXPC), g_APPName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If

        m_dtPCInfo(iIndex) = pc
        ' A new PC takes slot m_nPCInfo, and the count grows only in that case.
        If iIndex = m_nPCInfo Then m_nPCInfo += 1
        If Not SaveSystemInfo(String.Format("{0}\{1}", strDrive, PCLIST_FILE2)) Then Return False
        ' The allowed PCs are recounted because m_nOKPC is not updated here. DB_Log(5) runs only
        ' if the update succeeded.
        Dim nOK As Integer = 0
        For i As Integer = 0 To m_nPCInfo - 1
            If m_dtPCInfo(i).bAllow Then nOK += 1
        Next
        If DB_Execute("UPDATE USBData SET [PCs]=?,[LastDate]=? WHERE [ID]=?", nOK, Now, m_SelectUSBID) Then DB_Log(5)
        Return True
    End Function

    ' 返却: USBメモリの使用者・個人PC・個人用データを消し、登録情報の使用者を外す
    Private Sub ReturnUSB()
        Dim strDrive As String = ComboDrive.Text
        If strDrive = "" OrElse m_SelectUSBID = "" Then Exit Sub
        Me.Cursor = Cursors.WaitCursor

        ' The cleared memory is saved back, so the files keep their fixed size but hold only empty
        ' User and UseDate lines. If the save fails, nothing else is changed.
        Call ClearPCInfo()
        m_strUserName = ""
        m_strUseDate = ""
        If Not SaveSystemInfo(String.Format("{0}\{1}", strDrive, PCLIST_FILE2)) Then Exit Sub
        Try
            ' A failure to delete wbUSBData is only logged, and the database is still updated.
            If File.Exists(String.Format("{0}\wbUSBData", strDrive)) Then File.Delete(String.Format("{0}\wbUSBData", strDrive))
        Catch ex As Exception
            g_Log.Print(LL_ERR, " *Form1::ReturnUSB() {0} {1}", strDrive, ex.Message)
        End Try
        ' The user is cleared in the database first. Only when that succeeds are PCs reset to 0
        ' and the change logged with mode 3.
        If DB_SetUserName2(m_SelectUSBID, "", g_strUSBStart, g_strUSBEnd) Then
            If DB_Execute("UPDATE USBData SET [PCs]=0,[LastDate]=? WHERE [ID]=?", Now, m_SelectUSBID) Then DB_Log(3)
        End If
    End Sub

    ' 使用禁止を解く
    Private Sub available()
        ' Runs only for a selected memory whose Tag is NG. Form4 in mode 5 is filled from
        ' ListView3 by fixed row indexes, including 5 for the user and 10 for the note. On OK,
        ' Invalid becomes Null with the edited note, and GetSystemInfo redraws, which refreshes
        ' the Tag.
        If m_SelectUSBID = "" OrElse ListView3.Tag <> "NG" Then Exit Sub
        Dim f As New Form4
        f.m_iMode = 5
        f.m_OyaForm1 = Me
        f.m_strPurchase = ListView3.Items(0).SubItems(1).Text
        f.m_strID = m_SelectUSBID
        f.m_strMaker = ListView3.Items(1).SubItems(1).Text
        f.m_strModel = ListView3.Items(2).SubItems(1).Text
        f.m_strNum = ListView3.Items(3).SubItems(1).Text
        f.m_iType = TypeToInt(ListView3.Items(4).SubItems(1).Text)
        f.m_strUser = ListView3.Items(5).SubItems(1).Text
        f.m_strNote = ListView3.Items(10).SubItems(1).Text
        If f.ShowDialog(Me) <> Windows.Forms.DialogResult.OK Then Exit Sub
        If DB_Execute("UPDATE USBData SET [Invalid]=Null,[Note]=?,[LastDate]=? WHERE [ID]=?", f.m_strNote, Now, m_SelectUSBID) Then DB_Log(8)
        Call GetSystemInfo()
    End Sub

    ' 解除キー: このUSBメモリの ID のキー（Setting6.dat の節と同じ makeMD5）を wbUSBSys\Key.dat に書く
    Private Sub MakeCancelkey()
        ' The key is makeMD5 of the upper-cased ID, so IDs that differ only in case give the same
        ' Key.dat. Errors are only logged, and no message is shown.
        If ComboDrive.Text = "" OrElse m_SelectUSBID = "" Then Exit Sub
        Try
            Directory.CreateDirectory(String.Format("{0}\wbUSBSys", ComboDrive.Text))
            File.WriteAllText(String.Format("{0}\wbUSBSys\Key.dat", ComboDrive.Text), makeMD5(m_SelectUSBID.ToUpper))
        Catch ex As Exception
            g_Log.Print(LL_ERR, " *Form1::MakeCancelkey() {0}", ex.Message)
        End Try
    End Sub
#End Region

#Region " DB"
    ''' <summary>
    ''' Form4 calls this before it keeps a logon user: False when another memory already has the
    ''' same logon user and domain (compared without case).
    ''' </summary>
    Public Function CheckLogonUser(ByVal strUser As String, ByVal strDomain As String, ByVal strID As String) As Boolean
        ' Runs against m_cn, the location that LoadInfoDB last opened.
        Return Module2.CheckLogonUser(m_cn, strUser, strDomain, strID)
    End Function

    ' 値を ? のパラメータで渡して SQL を実行する
    Private Function DB_Execute(ByVal strSQL As String, ByVal ParamArray values() As Object) As Boolean
        ' Values bind to the ? placeholders in order; in LetThisMAC, nOK, Now and the ID fill PCs,
        ' LastDate and ID. Success sets both change flags, which SaveInfoDB later passes to
        ' Module2. Errors are logged and return False without a message.
        Try
            NewCommand(m_cn, strSQL, values).Execute()
            m_bChangeDB = True
            m_bChangeLetUSB = True
            Return True
        Catch ex As Exception
            g_Log.Print(LL_ERR, " *Form1::DB_Execute() [{0}] {1}", strSQL, ex.Message)
            Return False
        End Try
    End Function

    ' 変更履歴（FormC の UpMode）: 選んだUSBメモリの行を写す
    Private Sub DB_Log(ByVal iUpMode As Integer)
        ' The flags are set only when Module2 reports success. The logged row is always the one
        ' for m_SelectUSBID.
        If Module2.DB_Log(m_cn, iUpMode, m_SelectUSBID) Then
            m_bChangeDB = True
            m_bChangeLetUSB = True
        End If
    End Sub
#End Region

End Class

' Keeps the program's settings in shared globals, along with the routines that create, lock,
' fetch, open and save the Jet databases that each location keeps in its share's Env folder.
' InitParam must run first: it sets the local folders under g_DataPath, creates g_Log and reads
' the local Setting.ini. InitServerParam and LoadParam then read the share's INI files. A location
' is edited between LoadInfoDB and SaveInfoDB. LoadInfoDB takes info.lok, copies Env\Info5.dat
' into the local Data folder and opens it. SaveInfoDB rebuilds the permission lists from USBData,
' uploads everything through TransServerData and releases the lock.
Imports System.Runtime.InteropServices
Imports System.IO
Imports ADODB
Imports ADOX
Imports JRO
Imports System.Text
Imports System.Threading
Imports Microsoft.Win32

Module Module2

    Public g_AppPath As String                  '//
    ''' <summary>
    ''' Root of the local folders. InitParam builds the Server, Work, Data and Log paths from it, so
    ''' it must be set before InitParam runs.
    ''' </summary>
    Public g_DataPath As String                 '//
    ''' <summary>
    ''' Folder of the local Setting.ini that InitParam reads, so it must also be set before
    ''' InitParam runs.
    ''' </summary>
    Public g_EnvPath As String
    Public g_OSVersion As String
    ''' <summary>
    ''' Together with g_ShareName it forms the \\server\share root of the own location.
    ''' InitServerParam, CheckServer and the first item of NewLocationMenu all use that pair.
    ''' </summary>
    Public g_ServerName As String               '// サーバー名
    Public g_ShareName As String                '// データ名
    ''' <summary>
    ''' Read from DataHold in the share's Setting.ini by InitServerParam, with 90 when the key is
    ''' absent.
    ''' </summary>
    Public g_iHold As Integer                   '// 容量（日数）
    ''' <summary>
    ''' LoadParam caps this at 1000.
    ''' </summary>
    Public g_iMAX_USB As Integer                '// 最大許可数
    ''' <summary>
    ''' LoadParam replaces any value above 20 with MAX_PC_DATA.
    ''' </summary>
    Public g_iMAX_PC As Integer                 '// PC数
    Public g_bExtendMode As Boolean             '// サーバー拡張ＵＳＢ制限
    Public g_bRestrain As Boolean               '// 参照先の拡張ＵＳＢ制限
    ''' <summary>
    ''' LoadParam cuts this to at most 65535.
    ''' </summary>
    Public g_iFileSize As UInt32                '// 制限するファイルサイズ
    ''' <summary>
    ''' LoadParam appends " 23:59:00" to the INI's bare date before parsing. g_strUSBEnd is the
    ''' expiry written into permission-list rows that lack their own dates.
    ''' </summary>
    Public g_dtUSBEnd As Date                   '// 使用期限
    Public g_strUSBEnd As String                '// 使用期限（文字列）
    Public g_APPName As String                  '// アプリケーション名    
    ''' <summary>
    ''' GetFunction sets this from the registry. SaveInfoDB builds the Setting2 list only while it
    ''' is True.
    ''' </summary>
    Public g_bFuncAttest As Boolean             '// 認証機能有効
    Public g_bFuncMemory As Boolean             '// メモリ暗号機能有効
    Public g_bFuncAttestClient As Boolean       '// クライアント用認証機能有効
    ''' <summary>
    ''' Copied as raw text from ExtendData in the share's Setting.ini; nothing here parses it.
    ''' </summary>
    Public g_strRestriction As String 'バージョン情報
    ''' <summary>
    ''' g_strUSBStart is the start written into permission-list rows that lack their own dates, the
    ''' counterpart of g_strUSBEnd.
    ''' </summary>
    Public g_dtUSBStart As Date                   '// 使用期限
    Public g_strUSBStart As String                '// 使用期限（文字列）

    Public Structure _Location
        Dim m_strLocation As String
        Dim m_strServerName As String
        Dim m_strShareName As String
    End Structure

    Public Const PROJECT_DIRECTORY As String = "wbWorkSS"
    ''' <summary>
    ''' One password is used in the connection string of every protected file here: Info5.dat,
    ''' Ref.dat, the two setting lists and the compaction in DBCompact1. USBLog.mdb is opened
    ''' without it.
    ''' </summary>
    Public Const DB_PASSWORD As String = "YOUR_DB_PASSWORD"
    ''' <summary>
    ''' Share name used when the local Setting.ini gives no ShareName.
    ''' </summary>
    Public Const DEFAULT_SHARNAME As String = "wbWorkSS$"
    Public Const MACLIST_FILE As String = "wbUSBSys\aaa.dat"
    Public Const USERNAME_FILE As String = "wbUSBSys\Info.dat"
    Public Const PCLIST_FILE2 As String = "wbUSBSys\eee.dat"
    ''' <summary>
    ''' Value that LoadParam gives g_iMAX_PC when the INI asks for more than 20.
    ''' </summary>
    Public Const MAX_PC_DATA As Integer = 99
    ''' <summary>
    ''' File name of a location's database, both on the share (Env\Info5.dat) and in the local Data
    ''' folder. InitParam deletes the local copy at start-up.
    ''' </summary>
    Public Const INFO_DB As String = "Info5.dat"
    ''' <summary>
    ''' Fallback for USBStart when that key is missing or not a date. The same text is later
    ''' inserted between # marks as a Jet date literal.
    ''' </summary>
    Public Const USE_DATA_S As String = "2016/01/01 00:00:00"        '使用期限: 開始(標準)
    Public Const USE_DATA_E As String = "2030/12/31 23:59:00"        '使用期限: 終了(標準)

    Public g_OSType As Integer

    ''' <summary>
    ''' Work\USBLog.mdb. MakeLogDB creates it without a password, and DBCompact2, which expects the
    ''' .mdb extension, compacts it.
    ''' </summary>
    Public g_LogDBFile As String        '// ログDB
    ''' <summary>
    ''' Server\Ref.dat, the list of other locations. MakeRefDB creates it and ConnectRefDB opens it
    ''' into g_cnRef.
    ''' </summary>
    Public g_RefDBFile As String        '// 部署となりDB
    ''' <summary>
    ''' Server\Collect5.dat. Only the path is set here; the file is made by MakeCollectDB when a
    ''' caller asks for it.
    ''' </summary>
    Public g_CollectDBFile As String    '// 部署集約DB
    Public g_bChangeRefDB As Boolean

    ''' <summary>
    ''' Text of the first item in NewLocationMenu. That item's Tag carries the own server and share.
    ''' </summary>
    Public Const MY_GROUP As String = "自グループ"

    ''' <summary>
    ''' Opened by ConnectRefDB and read by GetLocationCount and NewLocationMenu. Both fall into
    ''' their logged catch paths when it has not been opened.
    ''' </summary>
    Public g_cnRef As ADODB.Connection = Nothing    '// 部署DBコネクション

    ''' <summary>
    ''' Created in InitParam. Routines here log through it, even inside their Catch blocks, so
    ''' InitParam must run before any of them.
    ''' </summary>
    Public g_Log As CLog
    ''' <summary>
    ''' Levels passed to g_Log.Print. InitParam sets g_Log.Level from the Debug/briroZa key of the
    ''' local Setting.ini.
    ''' </summary>
    Public Const LL_INFO As Integer = 9
    Public Const LL_ERR As Integer = 0

    Public g_strUser As String                          '// ユーザー
    Public g_strPass As String                          '// パスワード
    Public g_bServerOS As Boolean                        '// サーバーOS
    Public g_bUseAutorun As Boolean                     '// autorunを使用するかどうか
    Public g_strDefaultFunctionValue As String          '// グローバルな機能の値
    Public g_bExceptPC As Boolean                       '// 例外用指定

    ' [Memory] -> Setting.dat
    ' [Attest] -> Setting2.dat
    Public Const DB_MEMORY As String = "Setting"
    ''' <summary>
    ''' SaveInfoDB builds Data\Setting.lst and Data\Setting2.lst from these names. Each .lst is a
    ''' Jet file, and the .dat written beside it holds the time it was built.
    ''' </summary>
    Public Const DB_ATTEST As String = "Setting2"

    ''' <summary>
    ''' LoadParam rebuilds this list and g_RestrictList with slot 0 left as Nothing and the entries
    ''' in 1 to UBound, so UBound equals the entry count.
    ''' </summary>
    Public g_DisallowList(0) As String                  '// 対象外のリスト
    Public g_RestrictList(0) As String                  '// 制限のリスト
    ''' <summary>
    ''' Filled the same way as the lists above, but only while g_CALDARA is True.
    ''' </summary>
    Public g_AllowURLList(0) As String                  '// 許可URLリスト

    ''' <summary>
    ''' Set by InitParam to the common application data folder.
    ''' </summary>
    Public g_strWorkPath As String                      '// ワークパス    
    ''' <summary>
    ''' From checkloop in the share's Setting4.ini, or 60 when that key is absent.
    ''' </summary>
    Public g_debug_Loop As Integer                      '// ループ制御    
    ''' <summary>
    ''' Gates the AllowURL scan in LoadParam; nothing shown here sets it.
    ''' </summary>
    Public g_CALDARA As Boolean = False                   '// Kanie用改造
    ''' <summary>
    ''' InitServerParam sets this to True only for an AllowMente value of exactly "1".
    ''' </summary>
    Public g_bAllowMente As Boolean = False
    ''' <summary>
    ''' From RefUSBInfo in the local Setting.ini; only "1" turns it on.
    ''' </summary>
    Public g_bRefUSBInfo As Boolean = False

    ''' <summary>
    ''' Window message 0x0010, which asks a window to close; CloseExplorerWindow posts it.
    ''' </summary>
    Private Const WM_CLOSE As Integer = 16

    '=== パラメータの初期設定 ===========================================================================
    Public Sub InitParam()

        ' Sets the local folders and files, creates g_Log and reads the local Setting.ini. With
        ' Resume Next, a failing step is skipped and the next one runs, so start-up never stops on
        ' a missing folder or a bad value. For example, a non-numeric debug level makes CInt fail
        ' and leaves iTemp at 0.
        On Error Resume Next

        Dim strInfoDir As String
        Dim strSettingFile As String
        Dim strLogDir As String
        Dim strTemp As String
        Dim iTemp As Integer

        ' //部署となりDBファイル名（フルパス）
        strInfoDir = String.Format("{0}\Server", g_DataPath)
        ' Each folder is created when missing before its file path is stored, so later Create or
        ' Open calls find their directory.
        If Not Directory.Exists(strInfoDir) Then Directory.CreateDirectory(strInfoDir)
        g_RefDBFile = String.Format("{0}\Ref.dat", strInfoDir)

        g_CollectDBFile = String.Format("{0}\Collect5.dat", strInfoDir)

        ' // ログDBファイル名（フルパス）
        strInfoDir = String.Format("{0}\Work", g_DataPath)
        If Not Directory.Exists(strInfoDir) Then Directory.CreateDirectory(strInfoDir)
        g_LogDBFile = String.Format("{0}\USBLog.mdb", strInfoDir)

        strInfoDir = String.Format("{0}\Data", g_DataPath)
        If Not Directory.Exists(strInfoDir) Then Directory.CreateDirectory(strInfoDir)
        ' The local Info5.dat and setting.lst from an earlier run are removed, so neither is
        ' opened or uploaded as if it were current.
        strSettingFile = String.Format("{0}\{1}", strInfoDir, INFO_DB)
        If File.Exists(strSettingFile) Then
            File.Delete(strSettingFile)
        End If
        strSettingFile = String.Format("{0}\setting.lst", strInfoDir)
        If File.Exists(strSettingFile) Then
            File.Delete(strSettingFile)
        End If

        '// ログ管理クラス
        strSettingFile = String.Format("{0}\Setting.ini", g_EnvPath)

        ' One buffer is reused for every key. Each GetPrivateProfileString call overwrites it, and
        ' a missing key or file yields the default given in that call.
        Dim strBuffer As New System.Text.StringBuilder(1024)

        'サーバー名
        GetPrivateProfileString("Info", "ServerName", "", strBuffer, strBuffer.Capacity, strSettingFile)
        ' An empty server name is kept as is; CheckExecControler and TransServerData both return
        ' early when the name is empty.
        g_ServerName = strBuffer.ToString

        'データフォルダー名
        GetPrivateProfileString("Info", "ShareName", DEFAULT_SHARNAME, strBuffer, strBuffer.Capacity, strSettingFile)
        g_ShareName = strBuffer.ToString

        'デバックログレベル
        GetPrivateProfileString("Debug", "briroZa", "0", strBuffer, strBuffer.Capacity, strSettingFile)
        strTemp = strBuffer.ToString
        iTemp = CInt(strTemp)


        strLogDir = String.Format("{0}\Log", g_DataPath)
        If Not Directory.Exists(strLogDir) Then Directory.CreateDirectory(strLogDir)
        Dim strLogFile As String = String.Format("{0}\briroZa.log", strLogDir)
        ' The log is created only after the Log folder exists, and the level read above is applied
        ' right after.
        g_Log = New CLog(strLogFile, False)
        g_Log.Level = iTemp

        '拡張モード
        GetPrivateProfileString("Debug", "briroZaExtend", "0", strBuffer, strBuffer.Capacity, strSettingFile)
        strTemp = strBuffer.ToString
        ' Only the exact text "1" turns the mode on; "true" or " 1" leave it off.
        g_bExtendMode = (strTemp = "1")

        '\\ 部署ＤＢの拡張ＵＳＢ制限拡張
        GetPrivateProfileString("System", "RefUSBInfo", "0", strBuffer, strBuffer.Capacity, strSettingFile)
        strTemp = strBuffer.ToString
        g_bRefUSBInfo = (strTemp = "1")

        ' The three flags are reset before GetFunction runs. That routine only clears a flag when
        ' its key is missing and swallows errors, so without this reset an earlier True could
        ' survive.
        g_bFuncAttest = False           '// 認証機能（サーバー）
        g_bFuncMemory = False           '// 認証機能（クライアント）
        g_bFuncAttestClient = False           '// 認証機能（クライアント）

        GetFunction()

        ' The work path does not depend on the INI and is set last.
        g_strWorkPath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)

    End Sub

    ''' <summary>
    ''' Sets the function flags from registry values under HKLM. A non-empty Attest or Memory value
    ''' under the Control key turns on g_bFuncAttest or g_bFuncMemory, and a non-empty Attest value
    ''' under the Client key turns on g_bFuncAttestClient. A missing key sets its flags False, but
    ''' an empty value leaves a flag as it was.
    ''' </summary>
    Public Sub GetFunction()
        Try
            Dim pKey As RegistryKey
            Dim strAttest As String
            Dim strMemory As String

            '\\ サーバー
            pKey = Registry.LocalMachine.OpenSubKey("Software\STUD\wbWorkSS\Control", False)
            ' The key is opened read-only (False), so the flags can be read without write access
            ' to HKLM.
            If pKey Is Nothing Then
                g_bFuncAttest = False
                g_bFuncMemory = False
            Else
                ' A missing value converts to Nothing, which VB compares equal to "", so it counts
                ' as off.
                strAttest = CStr(pKey.GetValue("Attest"))
                strMemory = CStr(pKey.GetValue("Memory"))
                pKey.Close()

                If Not strAttest = "" Then g_bFuncAttest = True
                If Not strMemory = "" Then g_bFuncMemory = True
            End If
        Catch ex As Exception
        End Try

        ' The Client key has its own Try, so a failure on the Control key does not stop it from
        ' being read.
        Try
            Dim pKey2 As RegistryKey

            '\\ クライアント
            pKey2 = Registry.LocalMachine.OpenSubKey("Software\STUD\wbWorkSS\Client", False)
            If pKey2 Is Nothing Then
                g_bFuncAttestClient = False
            Else
                Dim strAttestClient As String = CStr(pKey2.GetValue("Attest"))
                pKey2.Close()

                If Not strAttestClient = "" Then g_bFuncAttestClient = True
            End If
        Catch ex As Exception
        End Try
    End Sub


    '=== パラメータの初期設定 ===========================================================================
    Public Sub InitServerParam()

        ' Reads the share's Env INI files, so it must follow InitParam, which supplies
        ' g_ServerName and g_ShareName. When the share is unreachable, each read returns its
        ' default and Resume Next skips the failing writes.
        On Error Resume Next

        Dim strTemp As String
        Dim iTemp As Integer
        Dim strFile As String
        Dim strBuffer As New System.Text.StringBuilder(1024)

        '// データ保持期間
        strFile = String.Format("\\{0}\{1}\Env\Setting.ini", g_ServerName, g_ShareName)

        GetPrivateProfileString("Info", "DataHold", "90", strBuffer, strBuffer.Capacity, strFile)
        strTemp = strBuffer.ToString
        ' With Resume Next, a non-numeric DataHold makes CInt fail and leaves g_iHold at its
        ' previous value.
        g_iHold = CInt(strTemp)

        '// 例外を制御
        strFile = String.Format("\\{0}\{1}\Env\Setting2.ini", g_ServerName, g_ShareName)
        ' The key is this computer's name, so each PC is listed separately under [Except]. Only a
        ' value of "1" sets g_bExceptPC.
        GetPrivateProfileString("Except", My.Computer.Name, "", strBuffer, strBuffer.Capacity, strFile)
        strTemp = strBuffer.ToString
        g_bExceptPC = (strTemp = "1")

        '// サーバーのデバッグ情報
        strFile = String.Format("\\{0}\{1}\Env\Setting4.ini", g_ServerName, g_ShareName)
        GetPrivateProfileString("Param", "checkloop", "60", strBuffer, strBuffer.Capacity, strFile)
        ' A non-numeric checkloop leaves g_debug_Loop unchanged, because the failed CInt is
        ' skipped.
        g_debug_Loop = CInt(strBuffer.ToString)

        ' 毎分０サーバーの動作を許可[0]/[1] 許可:拡張モード
        Dim strAllowMente As String
        ' AllowMente is read from Setting4.ini. The default "x" marks a missing key. In that case
        ' the key is written as "0" so it exists next time, and g_bAllowMente stays False.
        GetPrivateProfileString("Info", "AllowMente", "x", strBuffer, strBuffer.Capacity, strFile)
        strAllowMente = strBuffer.ToString
        If strAllowMente = "x" Then
            Dim strSysDir As String
            strSysDir = String.Format("\\{0}\{1}\Env", g_ServerName, g_ShareName)
            If Directory.Exists(strSysDir) = False Then Directory.CreateDirectory(strSysDir)
            WritePrivateProfileString("Info", "AllowMente", "0", strFile)
        End If
        g_bAllowMente = (strAllowMente = "1")

    End Sub

    '=== パラメータの初期設定 ===========================================================================
    Public Sub LoadParam(ByVal strServer As String, ByVal strShare As String)
        ' Fills the location limits and lists from \\strServer\strShare\Env\Setting.ini.
        ' LoadInfoDB calls it after a database opens, so the globals follow the location being
        ' edited. Under Resume Next, a value that fails to convert keeps its previous content.
        On Error Resume Next

        Dim strFile As String
        Dim strMACFile As String            '// MACリスト
        Dim strPCFile As String             '// PCリスト
        Dim strBuffer As New System.Text.StringBuilder(1024)
        Dim strTemp As String
        Dim iTemp As Integer
        Dim i As Integer

        ' //
        strFile = String.Format("\\{0}\{1}\Env\Setting.ini", strServer, strShare)

        ' // 最大許可数
        GetPrivateProfileString("System", "USB", "100", strBuffer, strBuffer.Capacity, strFile)
        strTemp = strBuffer.ToString
        ' Values above 1000 are cut to 1000, so 1500 becomes 1000.
        g_iMAX_USB = CInt(strTemp)
        If g_iMAX_USB > 1000 Then g_iMAX_USB = 1000

        '// PC数
        GetPrivateProfileString("System", "UserPC", "10", strBuffer, strBuffer.Capacity, strFile)
        strTemp = strBuffer.ToString
        g_iMAX_PC = CInt(strTemp)
        ' Any value above 20 becomes MAX_PC_DATA (99), so 21 and 500 both end up as 99, while 20
        ' and below are kept.
        If g_iMAX_PC > 20 Then g_iMAX_PC = MAX_PC_DATA

        '// Autorunファイルを作成するかどうか
        GetPrivateProfileString("System", "UseAutorun", "0", strBuffer, strBuffer.Capacity, strFile)
        strTemp = strBuffer.ToString
        g_bUseAutorun = (strTemp = "1")

        '// 制限するファイルサイズ
        GetPrivateProfileString("System", "SystemFileSize", "8192", strBuffer, strBuffer.Capacity, strFile)
        strTemp = strBuffer.ToString
        ' CUInt rejects negative text, so "-1" is skipped and leaves the old size; 70000 is cut to
        ' 65535.
        g_iFileSize = CUInt(strTemp)
        If g_iFileSize > 65535 Then g_iFileSize = 65535

        '--> 2015/02/02 ２重制限対応
        ' // PCの拡張制限
        GetPrivateProfileString("System", "Extend", "0", strBuffer, strBuffer.Capacity, strFile)
        strTemp = strBuffer.ToString
        g_bRestrain = (strTemp = "1")
        ' Extend sets the PC's extended limit flag, and ExtendData is kept verbatim beside it.
        GetPrivateProfileString("System", "ExtendData", "", strBuffer, strBuffer.Capacity, strFile)
        g_strRestriction = strBuffer.ToString
        '<--

        GetPrivateProfileString("Info", "USBStart", USE_DATA_S, strBuffer, strBuffer.Capacity, strFile)
        strTemp = strBuffer.ToString
        ' A USBStart that is not a date falls back to USE_DATA_S, so DateTime.Parse is given a
        ' string it can read.
        If Not IsDate(strTemp) Then strTemp = USE_DATA_S
        g_dtUSBStart = DateTime.Parse(strTemp)
        g_strUSBStart = strTemp

        GetPrivateProfileString("Info", "USBEnd", USE_DATA_E, strBuffer, strBuffer.Capacity, strFile)
        strTemp = strBuffer.ToString
        ' The INI holds a bare date, and "Y/M/D" becomes "Y/M/D 23:59:00". When the key is
        ' missing, the default already carries a time, the doubled time fails IsDate, and
        ' USE_DATA_E is used as it stands.
        strTemp = strTemp & " 23:59:00"
        If Not IsDate(strTemp) Then strTemp = USE_DATA_E
        g_dtUSBEnd = DateTime.Parse(strTemp)
        g_strUSBEnd = strTemp

        ' The default function value is kept as text; no conversion happens here.
        GetPrivateProfileString("Function", "Default", "", strBuffer, strBuffer.Capacity, strFile)
        g_strDefaultFunctionValue = strBuffer.ToString

        ' Both lists restart with one empty slot 0, so an INI without entries leaves UBound at 0.
        g_DisallowList = New String(0) {}           '// 対象外
        g_RestrictList = New String(0) {}           '// 制約
        Dim iIndex As Integer = 0
        i = 0

        '// 対象外のリスト 
        Dim strSection As String
        ' Keys Disallow000 to Disallow999 are read in order, and the first empty or missing key
        ' ends the scan. With Disallow000="a", Disallow001="b" and no Disallow002, the array
        ' becomes {Nothing, "a", "b"}. A gap in the numbering hides every later key.
        Do
            strSection = String.Format("Disallow{0:000}", i)
            GetPrivateProfileString("Disallow", strSection, "", strBuffer, strBuffer.Capacity, strFile)
            strTemp = strBuffer.ToString
            If strTemp = "" Then Exit Do
            iIndex = iIndex + 1
            ReDim Preserve g_DisallowList(iIndex)
            g_DisallowList(iIndex) = strTemp
            i = i + 1
        Loop While i <= 999

        ' // 制約リスト
        iIndex = 0
        i = 0
        ' Same scan for Restrict000 to Restrict999, with the same one-slot offset and stop at the
        ' first gap.
        Do
            strSection = String.Format("Restrict{0:000}", i)
            GetPrivateProfileString("Restrict", strSection, "", strBuffer, strBuffer.Capacity, strFile)
            strTemp = strBuffer.ToString
            If strTemp = "" Then Exit Do
            iIndex = iIndex + 1
            ReDim Preserve g_RestrictList(iIndex)
            g_RestrictList(iIndex) = strTemp
            i = i + 1
        Loop While i <= 999

        ' // Kanie用対応
        If g_CALDARA Then
            ' AllowURL
            ReDim g_AllowURLList(0)

            ' AllowURL000 onward is scanned the same way, but only in this mode; otherwise
            ' g_AllowURLList keeps whatever it held.
            iIndex = 0
            i = 0
            Do
                strSection = String.Format("AllowURL{0:000}", i)
                GetPrivateProfileString("AllowURL", strSection, "", strBuffer, strBuffer.Capacity, strFile)
                strTemp = strBuffer.ToString
                If strTemp = "" Then Exit Do
                iIndex = iIndex + 1
                ReDim Preserve g_AllowURLList(iIndex)
                g_AllowURLList(iIndex) = strTemp
                i = i + 1
            Loop While i <= 999
        End If

        ' Each load writes the limits in force for the location just read, which gives the log a
        ' trace of which server's values applied.
        g_Log.Print(LL_ERR, "Env ================================")
        g_Log.Print(LL_ERR, "  Server  :[{0}]", strServer)
        g_Log.Print(LL_ERR, "  Shere   :[{0}]", strShare)
        g_Log.Print(LL_ERR, "  Max USB :[{0}]", g_iMAX_USB)
        g_Log.Print(LL_ERR, "  Max PC  :[{0}]", g_iMAX_PC)
        g_Log.Print(LL_ERR, "  FileSize:[{0}]", g_iFileSize)
        If g_bUseAutorun Then g_Log.Print(LL_ERR, "  Autorun :[使用する]")

        g_Log.Print(LL_ERR, "  UseEnd  :[{0}]", g_strUSBEnd)
        g_Log.Print(LL_ERR, "  DefFuc  :[{0}]", g_strDefaultFunctionValue)
        g_Log.Print(LL_INFO, "          :[{0}]", g_strWorkPath)
        g_Log.Print(LL_ERR, "====================================")

    End Sub

    '=== DBの初期設定モード =============================================================================
    Public Function InitDB() As Boolean

        ' Creates Ref.dat and USBLog.mdb when their files are missing. An existing file is used as
        ' it is, without checking its tables. Returns True only when each file already existed or
        ' was created.
        Dim fResult As Boolean = True
        Dim fRef As Boolean = True
        Dim fLogin As Boolean = True

        '-- 各DBの作成
        If File.Exists(g_RefDBFile) = False Then
            fRef = MakeRefDB()
        End If

        If File.Exists(g_LogDBFile) = False Then
            fLogin = MakeLogDB()
        End If

        ' fResult is never changed, so the outcome rests on the two creation results.
        If fResult And fRef And fLogin Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Creates a password-protected Jet database at strFile holding USBData (one row per memory)
    ''' and LogData (its change history). LoadInfoDB calls it when the share had no Info5.dat.
    ''' Catalog.Create fails when the file already exists, so this returns False, logged, in that
    ''' case.
    ''' </summary>
    Public Function MakeInfoDB(ByVal strFile As String) As Boolean

        Dim strCon As String
        strCon = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strFile & ";Jet OLEDB:Database Password=" & DB_PASSWORD
        Dim cat As ADOX.Catalog
        Dim idx As ADOX.Index
        Dim tbl As ADOX.Table

        cat = New ADOX.Catalog
        Try
            ' Create makes the file and opens the catalog's connection, which is closed at the
            ' end.
            cat.Create(strCon)

            tbl = New ADOX.Table

            ' Columns that are not marked nullable below, ID and Halt, are required, so every
            ' insert into USBData must supply them.
            With tbl
                .Name = "USBData"
                .Columns.Append("ID", ADOX.DataTypeEnum.adVarWChar, 250)    '// 0
                .Columns.Append("Purchase", ADOX.DataTypeEnum.adDate, 0)    '// 1
                .Columns.Append("Maker", ADOX.DataTypeEnum.adVarWChar, 250) '// 2
                .Columns.Append("Mode", ADOX.DataTypeEnum.adVarWChar, 250)  '// 3
                .Columns.Append("Num", ADOX.DataTypeEnum.adVarWChar, 250)   '// 4
                .Columns.Append("Type", ADOX.DataTypeEnum.adInteger, 0)     '// 5　1 申請 2 貸出
                .Columns.Append("Invalid", ADOX.DataTypeEnum.adDate, 0)     '// 6
                .Columns.Append("Note", ADOX.DataTypeEnum.adVarWChar, 250)  '// 7
                .Columns.Append("User", ADOX.DataTypeEnum.adVarWChar, 250)  '// 8
                .Columns.Append("PCs", ADOX.DataTypeEnum.adInteger, 0)      '// 9
                .Columns.Append("Halt", ADOX.DataTypeEnum.adBoolean, 0)     '// 10
                .Columns.Append("LastDate", ADOX.DataTypeEnum.adDate, 0)     '// 11
                .Columns.Append("UseDateS", ADOX.DataTypeEnum.adDate, 0)     '// 12
                .Columns.Append("UseDateE", ADOX.DataTypeEnum.adDate, 0)     '// 13
                .Columns.Append("Func", ADOX.DataTypeEnum.adInteger, 0)      '// 14
                .Columns.Append("LogonUser", ADOX.DataTypeEnum.adVarWChar, 250) '//15
                .Columns.Append("LogonDom", ADOX.DataTypeEnum.adVarWChar, 250)  '//16
                .Columns("Purchase").Attributes = ColumnAttributesEnum.adColNullable
                .Columns("Maker").Attributes = ColumnAttributesEnum.adColNullable
                .Columns("Mode").Attributes = ColumnAttributesEnum.adColNullable
                .Columns("Num").Attributes = ColumnAttributesEnum.adColNullable
                .Columns("Type").Attributes = ColumnAttributesEnum.adColNullable
                .Columns("Invalid").Attributes = ColumnAttributesEnum.adColNullable
                .Columns("Note").Attributes = ColumnAttributesEnum.adColNullable
                .Columns("User").Attributes = ColumnAttributesEnum.adColNullable
                .Columns("PCs").Attributes = ColumnAttributesEnum.adColNullable
                .Columns("LastDate").Attributes = ColumnAttributesEnum.adColNullable
                .Columns("UseDateS").Attributes = ColumnAttributesEnum.adColNullable
                .Columns("UseDateE").Attributes = ColumnAttributesEnum.adColNullable
                .Columns("Func").Attributes = ColumnAttributesEnum.adColNullable
                .Columns("LogonUser").Attributes = ColumnAttributesEnum.adColNullable
                .Columns("LogonDom").Attributes = ColumnAttributesEnum.adColNullable

            End With

            cat.Tables.Append(tbl)

            '// インデックス
            ' IDの主キーインデックス
            idx = New ADOX.Index
            ' ID is the primary key, so two memories cannot share an ID; a second insert with the
            ' same ID fails.
            With idx
                .Name = "PrimaryKey"
                .Columns.Append("ID", ADOX.DataTypeEnum.adVarWChar, 250)  '// 0
                .PrimaryKey = True
            End With
            tbl.Indexes.Append(idx)

            tbl = Nothing
            idx = Nothing
            '----

            tbl = New ADOX.Table

            With tbl
                .Name = "LogData"
                .Columns.Append("UpDate", ADOX.DataTypeEnum.adDate, 0)         '// 0
                .Columns.Append("UpHost", ADOX.DataTypeEnum.adVarWChar, 250)   '// 1
                .Columns.Append("UpUser", ADOX.DataTypeEnum.adVarWChar, 250)   '// 2
                .Columns.Append("UpMode", ADOX.DataTypeEnum.adInteger, 0)      '// 3
                .Columns.Append("ID", ADOX.DataTypeEnum.adVarWChar, 250)       '// 4
                .Columns.Append("Purchase", ADOX.DataTypeEnum.adDate, 0)       '// 5
                .Columns.Append("Maker", ADOX.DataTypeEnum.adVarWChar, 250)    '// 6
                .Columns.Append("Mode", ADOX.DataTypeEnum.adVarWChar, 250)     '// 7
                .Columns.Append("Num", ADOX.DataTypeEnum.adVarWChar, 250)      '// 8
                .Columns.Append("Type", ADOX.DataTypeEnum.adInteger, 0)        '// 9
                .Columns.Append("Invalid", ADOX.DataTypeEnum.adDate, 0)        '// 10
                .Columns.Append("Note", ADOX.DataTypeEnum.adVarWChar, 250)     '// 11
                .Columns.Append("User", ADOX.DataTypeEnum.adVarWChar, 250)     '// 12
                .Columns.Append("PCs", ADOX.DataTypeEnum.adInteger, 0)         '// 13
                .Columns.Append("Halt", ADOX.DataTypeEnum.adBoolean, 0)        '// 14
                .Columns.Append("UseDateS", ADOX.DataTypeEnum.adDate, 0)       '// 15
                .Columns.Append("UseDateE", ADOX.DataTypeEnum.adDate, 0)       '// 16
                .Columns.Append("Func", ADOX.DataTypeEnum.adInteger, 0)        '// 17
                .Columns.Append("LogonUser", ADOX.DataTypeEnum.adVarWChar, 250) '// 18
                .Columns.Append("LogonDom", ADOX.DataTypeEnum.adVarWChar, 250)  '// 19
                .Columns("Purchase").Attributes = ColumnAttributesEnum.adColNullable
                .Columns("Maker").Attributes = ColumnAttributesEnum.adColNullable
                .Columns("Mode").Attributes = ColumnAttributesEnum.adColNullable
                .Columns("Num").Attributes = ColumnAttributesEnum.adColNullable
                .Columns("Type").Attributes = ColumnAttributesEnum.adColNullable
                .Columns("Invalid").Attributes = ColumnAttributesEnum.adColNullable
                .Columns("Note").Attributes = ColumnAttributesEnum.adColNullable
                .Columns("User").Attributes = ColumnAttributesEnum.adColNullable
                .Columns("PCs").Attributes = ColumnAttributesEnum.adColNullable
                .Columns("UseDateS").Attributes = ColumnAttributesEnum.adColNullable
                .Columns("UseDateE").Attributes = ColumnAttributesEnum.adColNullable
                .Columns("Func").Attributes = ColumnAttributesEnum.adColNullable
                .Columns("LogonUser").Attributes = ColumnAttributesEnum.adColNullable
                .Columns("LogonDom").Attributes = ColumnAttributesEnum.adColNullable
            End With

            cat.Tables.Append(tbl)
            '// インデックス
            idx = New ADOX.Index
            ' LogData's ID and UpDate indexes are not unique, so one memory can have many log
            ' rows, found by ID or by time.
            With idx
                .Name = "ID"
                .Columns.Append("ID", ADOX.DataTypeEnum.adVarWChar, 250)  '// 0
            End With
            tbl.Indexes.Append(idx)

            idx = Nothing

            idx = New ADOX.Index
            With idx
                .Name = "UpDate"
                .Columns.Append("UpDate", ADOX.DataTypeEnum.adDate, 0)         '// 0
            End With
            tbl.Indexes.Append(idx)

            idx = Nothing
            tbl = Nothing

            ' The connection is closed and the COM references dropped before forcing a collection
            ' and waiting for finalizers. This releases the catalog's COM objects and their hold
            ' on the file before a caller opens, compacts or copies it.
            cat.ActiveConnection.Close()
            cat = Nothing

            GC.Collect()
            GC.WaitForPendingFinalizers()

            Return True

        Catch ex As Exception
            cat = Nothing
            g_Log.Print(LL_ERR, " *MakeInfoDB({0}) {1}", strFile, ex.Message)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Creates the export file that Form2.ExportData fills and ImportData reads: one table
    ''' USBDataM with the location name beside the memory's columns.
    ''' </summary>
    Public Function MakeCollectDB(ByVal strFile As String) As Boolean

        Dim strCon As String
        strCon = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strFile & ";Jet OLEDB:Database Password=" & DB_PASSWORD
        Dim cat As ADOX.Catalog
        Dim tbl As ADOX.Table

        cat = New ADOX.Catalog
        Try
            cat.Create(strCon)

            tbl = New ADOX.Table

            ' USBDataM has neither key nor index, so duplicate rows are accepted.
            With tbl
                .Name = "USBDataM"
                .Columns.Append("Location", ADOX.DataTypeEnum.adVarWChar, 250) '// 0
                .Columns.Append("ID", ADOX.DataTypeEnum.adVarWChar, 250)       '// 1
                .Columns.Append("Purchase", ADOX.DataTypeEnum.adDate, 0)       '// 2
                .Columns.Append("Maker", ADOX.DataTypeEnum.adVarWChar, 250)    '// 3
                .Columns.Append("Mode", ADOX.DataTypeEnum.adVarWChar, 250)     '// 4
                .Columns.Append("Num", ADOX.DataTypeEnum.adVarWChar, 250)      '// 5
                .Columns.Append("User", ADOX.DataTypeEnum.adVarWChar, 250)     '// 6
                .Columns.Append("Type", ADOX.DataTypeEnum.adInteger, 0)        '// 7
                .Columns("Location").Attributes = ColumnAttributesEnum.adColNullable
                .Columns("Purchase").Attributes = ColumnAttributesEnum.adColNullable
                .Columns("Maker").Attributes = ColumnAttributesEnum.adColNullable
                .Columns("Mode").Attributes = ColumnAttributesEnum.adColNullable
                .Columns("Num").Attributes = ColumnAttributesEnum.adColNullable
                .Columns("User").Attributes = ColumnAttributesEnum.adColNullable
                .Columns("Type").Attributes = ColumnAttributesEnum.adColNullable
            End With

            cat.Tables.Append(tbl)
            tbl = Nothing

            cat.ActiveConnection.Close()
            cat = Nothing

            GC.Collect()
            GC.WaitForPendingFinalizers()

            Return True

        Catch ex As Exception
            cat = Nothing
            g_Log.Print(LL_ERR, " *MakeCollectDB({0}) {1}", strFile, ex.Message)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Creates the password-protected Ref.dat at g_RefDBFile with LocationData, the table that
    ''' GetLocationCount and NewLocationMenu read. The numbered log lines show how far creation got
    ''' before a failure.
    ''' </summary>
    Private Function MakeRefDB() As Boolean

        Dim strCon As String

        strCon = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & g_RefDBFile & ";Jet OLEDB:Database Password=" & DB_PASSWORD
        Dim cat As ADOX.Catalog
        Dim idx As ADOX.Index
        Dim tbl As ADOX.Table

        cat = New ADOX.Catalog
        Try
            g_Log.Print(LL_ERR, " MakeRefDB() -1")
            cat.Create(strCon)
            g_Log.Print(LL_ERR, " MakeRefDB() -2")

            '// 一覧テーブル
            tbl = New ADOX.Table

            With tbl
                .Name = "LocationData"
                .Columns.Append("Name", ADOX.DataTypeEnum.adVarWChar, 250)      '// 0
                .Columns.Append("Server", ADOX.DataTypeEnum.adVarWChar, 250)    '// 1
                .Columns.Append("IP", ADOX.DataTypeEnum.adVarWChar, 250)        '// 2
                .Columns.Append("Share", ADOX.DataTypeEnum.adVarWChar, 250)     '// 3
                .Columns.Append("Select", ADOX.DataTypeEnum.adBoolean, 0)       '// 4
                .Columns.Append("Num", ADOX.DataTypeEnum.adInteger, 0)          '// 5
                .Columns("IP").Attributes = ColumnAttributesEnum.adColNullable
                .Columns("Share").Attributes = ColumnAttributesEnum.adColNullable
            End With

            cat.Tables.Append(tbl)

            g_Log.Print(LL_ERR, " MakeRefDB() -3")
            '// インデックス
            idx = New ADOX.Index
            ' Name and Server together form the key, so two rows may share a name if their servers
            ' differ, but the same pair is rejected. Select and Num are required, unlike IP and
            ' Share.
            With idx
                .Name = "PrimaryKey"
                .Columns.Append("Name", ADOX.DataTypeEnum.adVarWChar, 250)  '// 0
                .Columns.Append("Server", ADOX.DataTypeEnum.adVarWChar, 250)  '// 1
                .PrimaryKey = True
            End With
            tbl.Indexes.Append(idx)

            tbl = Nothing
            idx = Nothing

            g_Log.Print(LL_ERR, " MakeRefDB() -4")
            cat.ActiveConnection.Close()
            cat = Nothing

            GC.Collect()
            GC.WaitForPendingFinalizers()
            g_Log.Print(LL_ERR, " MakeRefDB() -5")

            Return True

        Catch ex As Exception
            cat = Nothing
            g_Log.Print(LL_ERR, " *MakeRefDB({0}) {1}", g_RefDBFile, ex.Message)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Creates the Jet file behind Setting.lst, whose USBList holds one row per permitted memory ID
    ''' (Key), a Let flag and an optional validity window. MakeNewSettingDataMemory calls it after
    ''' deleting any old file.
    ''' </summary>
    Private Function MakeSettingDBMemory(ByVal strSettingDBFile As String) As Boolean

        Dim strCon As String
        Dim cat As ADOX.Catalog
        Dim idx As ADOX.Index
        Dim tbl As ADOX.Table

        strCon = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strSettingDBFile & ";Jet OLEDB:Database Password=" & DB_PASSWORD
        cat = New ADOX.Catalog

        Try
            cat.Create(strCon)

            '// 許可テーブル
            tbl = New ADOX.Table

            With tbl
                .Name = "USBList"
                .Columns.Append("Key", ADOX.DataTypeEnum.adVarWChar, 250)      '// 0
                .Columns.Append("Let", ADOX.DataTypeEnum.adBoolean, 0)         '// 1
                ' += 2016/03/15 追加 -->
                .Columns.Append("UseDateS", ADOX.DataTypeEnum.adDate, 0) '// 2
                .Columns.Append("UseDateE", ADOX.DataTypeEnum.adDate, 0) '// 3
                ' += 2016/03/15 追加 <--
                .Columns("UseDateS").Attributes = ColumnAttributesEnum.adColNullable
                .Columns("UseDateE").Attributes = ColumnAttributesEnum.adColNullable
            End With

            cat.Tables.Append(tbl)
            '// インデックス(主キー)
            idx = New ADOX.Index
            ' Key is unique, so the placeholder key 00000000 that MakeNewSettingDataMemory inserts
            ' first blocks a memory whose ID is that same text.
            With idx
                .Name = "PrimaryKey"
                .Columns.Append("Key", ADOX.DataTypeEnum.adVarWChar, 250)  '// 0
                .PrimaryKey = True
            End With
            tbl.Indexes.Append(idx)
            idx = Nothing
            tbl = Nothing

            cat.ActiveConnection.Close()
            cat = Nothing

            GC.Collect()
            GC.WaitForPendingFinalizers()
            ' DoEvents lets pending window messages run between the creation steps.
            Application.DoEvents()

            Return True

        Catch ex As Exception
            cat = Nothing
            g_Log.Print(LL_ERR, " *MakeSettingDBMemory({0}) {1}", strSettingDBFile, ex.Message)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Same build for the Setting2.lst file: UserList maps each memory ID (Key) to a logon ID and
    ''' domain, with an optional validity window. Only Key is required.
    ''' </summary>
    Private Function MakeSettingDBAttest(ByVal strSettingDBFile As String) As Boolean

        Dim strCon As String
        Dim cat As ADOX.Catalog
        Dim idx As ADOX.Index
        Dim tbl As ADOX.Table

        strCon = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strSettingDBFile & ";Jet OLEDB:Database Password=" & DB_PASSWORD
        cat = New ADOX.Catalog

        Try
            cat.Create(strCon)

            '// 許可テーブル
            tbl = New ADOX.Table

            With tbl
                .Name = "UserList"
                .Columns.Append("Key", ADOX.DataTypeEnum.adVarWChar, 250)      '// 0
                .Columns.Append("ID", ADOX.DataTypeEnum.adVarWChar, 250)      '// 1
                .Columns.Append("Dom", ADOX.DataTypeEnum.adVarWChar, 250)      '// 2
                .Columns.Append("UseDateS", ADOX.DataTypeEnum.adDate, 0) '// 3
                .Columns.Append("UseDateE", ADOX.DataTypeEnum.adDate, 0) '// 4
                .Columns("ID").Attributes = ColumnAttributesEnum.adColNullable
                .Columns("Dom").Attributes = ColumnAttributesEnum.adColNullable
                .Columns("UseDateS").Attributes = ColumnAttributesEnum.adColNullable
                .Columns("UseDateE").Attributes = ColumnAttributesEnum.adColNullable
            End With

            cat.Tables.Append(tbl)
            '// インデックス(主キー)
            idx = New ADOX.Index
            With idx
                .Name = "PrimaryKey"
                .Columns.Append("Key", ADOX.DataTypeEnum.adVarWChar, 250)  '// 0
                .PrimaryKey = True
            End With
            tbl.Indexes.Append(idx)
            idx = Nothing
            tbl = Nothing

            cat.ActiveConnection.Close()
            cat = Nothing

            GC.Collect()
            GC.WaitForPendingFinalizers()
            Application.DoEvents()

            Return True

        Catch ex As Exception
            cat = Nothing
            g_Log.Print(LL_ERR, " *MakeSettingDBAttest({0}) {1}", strSettingDBFile, ex.Message)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Creates Work\USBLog.mdb without a password, unlike the other databases here; that is why
    ''' DBCompact2 opens it with a plain connection string. LogData holds rows of single operations,
    ''' and LogFile holds one row per log file.
    ''' </summary>
    Private Function MakeLogDB() As Boolean

        Dim strCon As String
        Dim cat As ADOX.Catalog
        Dim idx As ADOX.Index
        Dim tbl As ADOX.Table

        strCon = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & g_LogDBFile & ";"
        cat = New ADOX.Catalog

        Try
            cat.Create(strCon)

            '// 一覧テーブル
            tbl = New ADOX.Table
            With tbl
                .Name = "LogData"
                .Columns.Append("Location", ADOX.DataTypeEnum.adVarWChar, 200)        '// 0
                .Columns.Append("DateTime", ADOX.DataTypeEnum.adDate, 0)              '// 1
                .Columns.Append("DataType", ADOX.DataTypeEnum.adInteger, 0)           '// 2
                .Columns.Append("PCName", ADOX.DataTypeEnum.adVarWChar, 50)           '// 3
                .Columns.Append("UserName", ADOX.DataTypeEnum.adVarWChar, 50)         '// 4
                .Columns.Append("USBID", ADOX.DataTypeEnum.adVarWChar, 250)           '// 5
                .Columns.Append("Operation", ADOX.DataTypeEnum.adInteger, 0)          '// 6   1 作成, 2 確認, 3 削除
                .Columns.Append("FileName", ADOX.DataTypeEnum.adVarWChar, 250)        '// 7
                .Columns("Location").Attributes = ColumnAttributesEnum.adColNullable
                .Columns("PCName").Attributes = ColumnAttributesEnum.adColNullable
                .Columns("UserName").Attributes = ColumnAttributesEnum.adColNullable
                .Columns("USBID").Attributes = ColumnAttributesEnum.adColNullable
                .Columns("Operation").Attributes = ColumnAttributesEnum.adColNullable
                .Columns("FileName").Attributes = ColumnAttributesEnum.adColNullable
            End With

            ' LogData in this file has no key or index, so identical rows may be stored.
            cat.Tables.Append(tbl)
            tbl = Nothing

            tbl = New ADOX.Table
            With tbl
                .Name = "LogFile"
                .Columns.Append("Location", ADOX.DataTypeEnum.adVarWChar, 200)      '// 0
                .Columns.Append("HostName", ADOX.DataTypeEnum.adVarWChar, 200)         '// 1
                .Columns.Append("FileName", ADOX.DataTypeEnum.adVarWChar, 250)        '// 2
                .Columns.Append("DateTime", ADOX.DataTypeEnum.adDate, 0)            '// 3
            End With

            cat.Tables.Append(tbl)

            '// インデックス
            ' コードの主キーインデックス
            idx = New ADOX.Index
            ' LogFile's key rejects a second row with the same Location, HostName and FileName.
            ' The Date index covers lookups by DateTime.
            With idx
                .Name = "PrimaryKey"
                .Columns.Append("Location", ADOX.DataTypeEnum.adVarWChar, 200)          '// 0
                .Columns.Append("HostName", ADOX.DataTypeEnum.adVarWChar, 200)          '// 1
                .Columns.Append("FileName", ADOX.DataTypeEnum.adVarWChar, 250)          '// 2
                .PrimaryKey = True
            End With
            tbl.Indexes.Append(idx)
            idx = Nothing

            '// インデックス
            idx = New ADOX.Index
            With idx
                .Name = "Date"
                .Columns.Append("DateTime", ADOX.DataTypeEnum.adDate, 0)          '// 0
            End With
            tbl.Indexes.Append(idx)
            idx = Nothing
            tbl = Nothing
            cat.ActiveConnection.Close()
            cat = Nothing
            GC.Collect()
            GC.WaitForPendingFinalizers()

            Return True

        Catch ex As Exception
            cat = Nothing
            g_Log.Print(LL_ERR, " *MakeLogDB({0}) {1}", g_LogDBFile, ex.Message)
            Return False
        End Try

    End Function

    '=== 部署DBに接続 ====================================================================================================
    Public Function ConnectRefDB() As Integer

        ' Puts a new open connection to Ref.dat into g_cnRef. Returns -1, the numeric value of
        ' True, on success and 0 on failure, so CBool of the result works as a flag.
        Try
            g_cnRef = New ADODB.ConnectionClass
            g_cnRef.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & g_RefDBFile & _
                                       ";Jet OLEDB:Database Password=" & DB_PASSWORD

            g_cnRef.Open()

            Return -1
        Catch ex As Exception
            g_Log.Print(LL_ERR, " *ConnectRefDB({0}) {1}", g_RefDBFile, ex.Message)
            Return 0
        End Try

    End Function

    '=== 項目からの抽出 ==================================================================================================
    Public Function TypeToString(ByVal iType As Integer) As String

        ' Turns a Type code into its label: only 1 gives 個人, and 0, 2 or any other value gives 貸与.
        Dim strReturn As String

        Try
            Select Case iType
                Case Is = 1
                    strReturn = "個人"
                Case Else
                    strReturn = "貸与"
            End Select
            Return strReturn
        Catch ex As Exception
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Inverse of TypeToString for 個人 (1); 貸与 and any other text give 0.
    ''' </summary>
    Public Function TypeToInt(ByVal strType As String) As Integer

        Select Case strType
            Case Is = "個人"
                Return 1
            Case Else
                Return 0
        End Select

    End Function

    ''' <summary>
    ''' Func codes combine two functions: 1 is encryption, 2 is authentication and 3 is both.
    ''' MakeNewSettingDataMemory takes 1 and 3, and MakeNewSettingDataAttest takes 2 and 3, so 3
    ''' puts a memory on both lists. Any other code gives "" and puts it on neither.
    ''' </summary>
    Public Function FunctionToString(ByVal iFunc As Integer) As String

        Dim strReturn As String

        Try
            strReturn = ""
            Select Case iFunc
                Case Is = 1
                    strReturn = "暗号化"
                Case Is = 2
                    strReturn = "認証"
                Case Is = 3
                    strReturn = "認証/暗号化"
                Case Else
                    strReturn = ""
            End Select

            Return strReturn
        Catch ex As Exception
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Exact inverse of FunctionToString for the three labels; any other text, including "", gives
    ''' 0.
    ''' </summary>
    Public Function FunctionToInt(ByVal strFunc As String) As Integer

        Select Case strFunc
            Case Is = "暗号化"
                Return 1
            Case Is = "認証"
                Return 2
            Case Is = "認証/暗号化"
                Return 3
            Case Else
                Return 0
        End Select

    End Function

    Public Sub SplitLogonData(ByVal strData As String, ByRef strUser As String, ByRef strDomain As String)

        ' 初期化
        If strData = "" Then
            strUser = ""            '\\ ユーザー
            strDomain = ""          '\\ ドメイン
            Exit Sub
        End If

        Dim strArray() As String = strData.Split(CChar("@"))
        Select Case strArray.Length
            Case 2
                strUser = strArray(0)       '\\ ユーザー
                strDomain = strArray(1)     '\\ ドメイン
            Case 1
                strUser = strArray(0)       '\\ ユーザー
                strDomain = ""              '\\ ドメイン
            Case Else
                strUser = ""            '\\ ユーザー
                strDomain = ""          '\\ ドメイン
        End Select

    End Sub

    ''' <summary>
    ''' Inverse of SplitLogonData: "abc" and "dom" give "abc@dom", an empty domain gives "abc", and
    ''' an empty user gives "" even when a domain is set.
    ''' </summary>
    Public Function MakeLogonUser(ByVal strUser As String, ByVal strDomain As String) As String

        Try
            If strUser = "" Then
                Return ""
            Else
                If strDomain = "" Then
                    Return strUser
                Else
                    Return strUser & "@" & strDomain
                End If
            End If
        Catch ex As Exception
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Closes open Explorer windows. WM_CLOSE is posted to each top-level window of class
    ''' ExploreWClass, and then of class CabinetWClass, that FindWindow finds.
    ''' </summary>
    Public Sub CloseExplorerWindow()

        Dim wnd As IntPtr
        Dim iTry As Integer

        iTry = 0
        Do
            ' FindWindow returns one matching window at a time, so the loop posts to it, waits and
            ' looks again until none is found.
            wnd = FindWindow("ExploreWClass", Nothing)
            If wnd = IntPtr.Zero Then
                Exit Do
            End If
            ' Posts happen for iTry 0 through 100, so a window that will not close costs at most
            ' 101 posts, about 30 seconds, per class.
            If iTry > 100 Then
                Exit Do
            End If
            PostMessage(wnd, WM_CLOSE, IntPtr.Zero, IntPtr.Zero)
            ' PostMessage returns without waiting, so the pause gives the window time to close.
            ' Otherwise the next FindWindow would find the same window again.
            Thread.Sleep(300)
            iTry = iTry + 1
        Loop

        iTry = 0
        Do
            wnd = FindWindow("CabinetWClass", Nothing)   ' フォルダー ウィンドウ
            If wnd = IntPtr.Zero Then
                Exit Do
            End If
            If iTry > 100 Then
                Exit Do
            End If
            PostMessage(wnd, WM_CLOSE, IntPtr.Zero, IntPtr.Zero)
            Thread.Sleep(300)
            iTry = iTry + 1
        Loop

    End Sub

    '-- 2016/04/01 サーバー存在の関数化
    Public Function CheckServer() As Boolean

        ' Returns False, after a message box and a log line, when \\g_ServerName\g_ShareName is
        ' not reachable as a directory.
        Dim strFile As String

        strFile = String.Format("\\{0}\{1}", g_ServerName, g_ShareName)
        ' // サーバーに接続できるかどうか
        If Not Directory.Exists(strFile) Then
            Dim strMsg As String = String.Format("サーバー ({0}) に接続できません。", g_ServerName)
            wbMessageBox(strMsg, g_APPName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            g_Log.Print(LL_ERR, " *CheckServer() ({0})に接続できません", strFile)
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Manages a lock file in the share's Env folder; its first line names the computer holding the
    ''' lock. iType picks the file: 0 edit.inf, 1 info.lok, 2 ref.lok. bLock True takes the lock and
    ''' False releases it. Returns "" on success or when there is nothing to do. Returns "**" when
    ''' the share is unreachable or a write fails, and the holder's name when another computer has
    ''' the lock. bMsg only controls the message boxes.
    ''' </summary>
    Public Function CheckExecControler(ByVal strServerName As String, ByVal strShareName As String, _
                                       ByVal bLock As Boolean, ByVal iType As Integer, _
                                       ByVal bMsg As Boolean) As String

        Dim strServerDir As String
        Dim strServerFile As String
        Dim strFile As String
        Dim sr As StreamReader
        Dim sw As StreamWriter
        Dim strLocker As String
        Dim strFileName As String
        Dim strMsg As String = ""

        strLocker = ""

        ' An empty server name and an unknown iType both return "", which callers read as success.
        If strServerName = "" Then
            Return ""
        End If

        Select Case iType
            Case Is = 0
                strFileName = "edit.inf"
            Case Is = 1
                strFileName = "info.lok"
            Case Is = 2
                strFileName = "ref.lok"
            Case Else
                Return ""
        End Select

        strServerDir = String.Format("\\{0}\{1}", strServerName, strShareName)

        If Not Directory.Exists(strServerDir) Then
            If bMsg Then
                strMsg = String.Format("サーバー ({0}) に接続できません。", strServerName)
                wbMessageBox(strMsg, g_APPName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            End If
            g_Log.Print(LL_ERR, " *CheckExecControler() ({0})に接続できません", strServerName)
            Return "**"
        End If

        strFile = String.Format("\\{0}\{1}\Env\{2}", strServerName, strShareName, strFileName)
        Try
            ' A read failure is only logged and leaves strLocker as "", so the lock counts as
            ' free. An empty file reads as Nothing, which VB compares equal to "", so it is free
            ' too.
            If File.Exists(strFile) Then
                sr = New StreamReader(strFile, System.Text.Encoding.GetEncoding("shift_jis"))
                strLocker = sr.ReadLine
                sr.Close()
            End If
        Catch ex As Exception
            g_Log.Print(LL_ERR, " *CheckExecControler() ({0}) {1}", strFile, ex.Message)
        End Try

        If bLock Then
            ' Names compare without case, so a lock this computer wrote earlier, in any casing, is
            ' still its own, and taking it again succeeds.
            If UCase(strLocker) = UCase(My.Computer.Name) Then
                Return ""
            ElseIf strLocker = "" Then
                Try
                    strServerFile = String.Format("\\{0}\{1}\Env", strServerName, strShareName)
                    If Not Directory.Exists(strServerFile) Then
                        Directory.CreateDirectory(strServerFile)
                    End If
                    ' The file is overwritten (append False) with this computer's name in
                    ' Shift-JIS, the same encoding used to read it.
                    sw = New StreamWriter(strFile, False, System.Text.Encoding.GetEncoding("shift_jis"))
                    sw.WriteLine(My.Computer.Name)
                    sw.Close()
                Catch ex As Exception
                    g_Log.Print(LL_ERR, " *CheckExecControler() ({0}) {1}", strServerFile, ex.Message)
                    Return "**"
                End Try
                Return ""
            Else
                If bMsg Then
                    strMsg = String.Format("管理機能は {0} で使用中です。" & vbCrLf & "終了するまでお待ちください。", strLocker)
                    wbMessageBox(strMsg, g_APPName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                End If
                g_Log.Print(LL_ERR, " -CheckExecControler() 管理機能は {0} で使用中です", strLocker)
                Return strLocker
            End If
        Else
            ' On release, no lock counts as success and this computer's own lock is deleted; a
            ' failed delete is only logged and still returns "". A lock held by another computer
            ' is left alone and "**" is returned.
            If strLocker = "" Then
                Return ""
            ElseIf UCase(strLocker) = UCase(My.Computer.Name) Then
                Try
                    File.Delete(strFile)
                Catch ex As Exception
                    g_Log.Print(LL_ERR, " -CheckExecControler() ({0}) {1}", strFile, ex.Message)
                End Try
                Return ""
            Else
                Return "**"
            End If
        End If

    End Function

    ''' <summary>
    ''' Moves a location's Info5.dat between the share's Env folder and the local Data folder. With
    ''' bLoad it copies the file down; otherwise it compacts the local copy and uploads it with
    ''' Setting.lst and Setting.dat. Returns the local Data folder unless it stops early. Then it
    ''' returns "" with strErrMsg set, except that an empty server or share returns "" with no
    ''' message.
    ''' </summary>
    Public Function TransServerData(ByVal strServerName As String, ByVal strShareName As String, _
                                    ByVal bLoad As Boolean, ByRef strErrMsg As String) As String

        strErrMsg = ""

        If strServerName = "" Or strShareName = "" Then Return ""
        Dim bLock As Boolean

        '// 管理者がいれば、処理を中断する。
        Dim strExec As String
        ' Both load and save first take info.lok. When this computer already holds it, as after a
        ' load, the call returns "" and work goes on. The lock stays held afterwards; SaveInfoDB,
        ' or LoadInfoDB after a failed open, releases it.
        strExec = CheckExecControler(strServerName, strShareName, True, 1, False)
        If Not strExec = "" Then
            Dim strTemp As String
            ' "**" means unreachable or unwritable; any other text is the name of the computer
            ' holding the lock.
            If strExec = "**" Then
                strTemp = String.Format("サーバー ({0}) に接続できません。", strServerName)

            Else
                strTemp = String.Format("管理機能は {0} で使用中です。" & vbCrLf & "終了するまでお待ちください。", strExec)
            End If
            g_Log.Print(LL_ERR, " -TransServerData() {0}", strTemp)
            strErrMsg = strTemp
            Return ""
        End If

        '// サーバーのロックなしで処理を実行
        bLock = False


        Dim strServerFile As String
        Dim strSettingFile As String
        strServerFile = String.Format("\\{0}\{1}\Env\{2}", strServerName, strShareName, INFO_DB)
        strSettingFile = String.Format("{0}\Data\{1}", g_DataPath, INFO_DB)

        Dim sw As New Stopwatch
        sw.Start()
        If bLoad Then
            If File.Exists(strServerFile) Then
                Try
                    ' Overwrites any local copy, so edits always start from the share's file.
                    File.Copy(strServerFile, strSettingFile, True)
                Catch ex As Exception
                    g_Log.Print(LL_ERR, " *TransServerData() [{0}] -> [{1}] :ファイルの読込に失敗しました", strServerFile, strSettingFile)
                    strErrMsg = "ファイルの読込に失敗しました。"
                    Return ""
                End Try
            Else
                Try
                    ' With no file on the share, the local copy is removed, so LoadInfoDB creates
                    ' an empty database instead of reopening an old one.
                    File.Delete(strSettingFile)
                Catch ex As Exception
                End Try
            End If
        Else
            If File.Exists(strSettingFile) Then

                ' The local copy is compacted first. If compaction fails, nothing is uploaded,
                ' only a log line is written, and the list files below are still handled.
                If DBCompact1(strSettingFile) Then

                    Try
                        ' The upload is written to a .wkf file first, so Env\Info5.dat is copied
                        ' as Env\Info5.wkf and then moved into place. A copy that fails midway
                        ' leaves the share's previous Info5.dat untouched.
                        Dim strTempFile As String = strServerFile.Replace(".dat", ".wkf")
                        File.Copy(strSettingFile, strTempFile, True)
                        If File.Exists(strServerFile) Then File.Delete(strServerFile)
                        File.Move(strTempFile, strServerFile)

                        Try
                            ' The local copy is removed after a successful upload, so the next
                            ' LoadInfoDB must fetch from the share.
                            File.Delete(strSettingFile)
                        Catch ex As Exception
                        End Try

                    Catch ex As Exception
                        g_Log.Print(LL_ERR, " *TransServerData() [{1}] -> [{0}] :ファイルの保存に失敗しました", strServerFile, strSettingFile)
                        strErrMsg = "ファイルの保存に失敗しました。"
                        Return ""
                    End Try
                Else
                    g_Log.Print(LL_ERR, " *TransServerData() [{0}] , [{1}] ", strServerFile, strSettingFile)
                End If
            Else
                '-- ファイルが存在しない。
                g_Log.Print(LL_ERR, " -TransServerData() [{0}] , [{1}]", strServerFile, strSettingFile)
            End If
        End If


        sw.Stop()
        g_Log.Print(LL_ERR, "  TransServerData() [{0}] ： {1} ", IIf(bLoad, "読込", "保存"), sw.Elapsed.ToString)

        If Not bLoad Then
            ' Setting.lst is uploaded the same way through a .wkf file, but only when a local one
            ' exists, as it does after SaveInfoDB rebuilt it.
            strServerFile = String.Format("\\{0}\{1}\Env\Setting.lst", strServerName, strShareName)
            strSettingFile = String.Format("{0}\Data\Setting.lst", g_DataPath)
            '-- ファイルが存在する時のみ保存
            If File.Exists(strSettingFile) Then
                Try
                    Dim strTempFile As String = strServerFile.Replace(".lst", ".wkf")
                    File.Copy(strSettingFile, strTempFile, True)
                    If File.Exists(strServerFile) Then File.Delete(strServerFile)
                    File.Move(strTempFile, strServerFile)

                    Try
                        File.Delete(strSettingFile)
                    Catch ex As Exception
                    End Try

                Catch ex As Exception
                    g_Log.Print(LL_ERR, " *TransServerData() [{1}] -> [{0}] :ファイルの保存に失敗しました", strServerFile, strSettingFile)
                    strErrMsg = "ファイルの保存に失敗しました。"
                    Return ""
                End Try
            End If
            ' Setting.dat, the build time written beside Setting.lst, is copied straight over with
            ' any error ignored.
            strServerFile = String.Format("\\{0}\{1}\Env\Setting.dat", strServerName, strShareName)
            strSettingFile = String.Format("{0}\Data\Setting.dat", g_DataPath)
            If File.Exists(strSettingFile) Then
                Try
                    File.Copy(strSettingFile, strServerFile, True)
                    File.Delete(strSettingFile)
                Catch ex As Exception
                End Try
            End If
        End If

        '-- ２：ロックするなら解除
        If bLock Then
            CheckExecControler(strServerName, strShareName, False, 1, False)
            Return ""
        End If

        Return String.Format("{0}\Data", g_DataPath)

    End Function

    ''' <summary>
    ''' Counts LocationData rows in g_cnRef. The static cursor makes RecordCount give the real
    ''' count, where a forward-only cursor would report -1. Returns 0 when the query fails or
    ''' g_cnRef is not open.
    ''' </summary>
    Public Function GetLocationCount() As Integer

        Dim rs As New ADODB.Recordset
        Dim strSql As String
        Dim iReturn As Integer

        iReturn = 0
        strSql = "SELECT [Name],[Server],[Share] From LocationData"
        Try
            rs.Open(strSql, g_cnRef, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockUnspecified)
            iReturn = rs.RecordCount
        Catch ex As Exception
            g_Log.Print(LL_ERR, " *GetLocationCount() {0}", ex.Message)
        Finally
            Try
                rs.Close()
            Catch ex As Exception
            End Try
            rs = Nothing
        End Try

        Return iReturn
    End Function

    ''' <summary>
    ''' Opens the password-protected Jet file strDBFile into the caller's cn, closing whatever cn
    ''' held before. Because cn is ByRef, the caller's variable receives the new connection, or an
    ''' unopened one when Open fails.
    ''' </summary>
    Public Function ConnectSelectDB(ByRef cn As ADODB.Connection, ByVal strDBFile As String) As Boolean

        Try
            If Not IsNothing(cn) Then
                Try
                    cn.Close()
                Catch ex As Exception
                End Try
                cn = Nothing
            End If
            cn = New ADODB.ConnectionClass
            cn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strDBFile & _
                                   ";Jet OLEDB:Database Password=" & DB_PASSWORD
            cn.Open()

            Return True

        Catch ex As Exception
            g_Log.Print(LL_ERR, " *ConnectSelectDB() {0}", ex.Message)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Makes a value fit inside a '...' Jet text literal by doubling each single quote, so a'b
    ''' becomes a''b. Nothing and DBNull both convert to "".
    ''' </summary>
    Private Function SqlText(ByVal value As Object) As String
        Return Convert.ToString(value).Replace("'", "''")
    End Function

    ''' <summary>
    ''' Rebuilds Setting.lst from the location database cnMaster. The file is deleted, recreated
    ''' empty by MakeSettingDBMemory and filled with one permitted row per qualifying memory, and a
    ''' Setting.dat beside it records the build time. Returns False when the file cannot be made or
    ''' any row fails; rows after a failed one are still tried.
    ''' </summary>
    Public Function MakeNewSettingDataMemory(ByVal cnMaster As ADODB.Connection, _
                                              ByVal strFile As String) As Boolean

        If File.Exists(strFile) Then File.Delete(strFile)

        If Not MakeSettingDBMemory(strFile) Then
            g_Log.Print(LL_ERR, " *MakeNewSettingDataMemory() {0}作成できない", strFile)
            Return False
        End If
        Application.DoEvents()

        Dim iData As Integer = 0
        Dim bResult As Boolean = True
        Dim strData As String
        Dim rs As New ADODB.Recordset
        Dim cn As New ADODB.Connection
        Dim strSql As String
        Try
            cn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strFile & _
                                  ";Jet OLEDB:Database Password=" & DB_PASSWORD
            cn.Open()

            ' The placeholder key 00000000 goes in first with Let False. If its insert fails, the
            ' failure is only logged and does not change the result.
            strData = "00000000"
            '-- デフォルト（有効な値）
            strSql = String.Format("INSERT INTO USBList([Key],[Let]) SELECT '{0}',0", strData)
            Try
                cn.Execute(strSql, , ADODB.CommandTypeEnum.adCmdText)
            Catch ex As Exception
                g_Log.Print(LL_ERR, " *MakeNewSettingDataMemory() -1: {0}", ex.Message)
            End Try

            ' += 2016/03/15 使用期限を追加 -->
            strSql = "SELECT [ID],[UseDateS],[UseDateE] FROM USBData WHERE ((Not [User]='') AND ([Invalid] Is Null) AND [Halt]=0 AND [Func] In (1,3))"

            ' A memory is listed when it has a user, no Invalid date, is not halted and its Func
            ' includes encryption (1 or 3). Jet evaluates Not [User]='' as Null for a Null User,
            ' so such rows are left out with the "" ones. If this open fails, the outer Catch
            ' returns False and the list holds only the placeholder.
            rs.Open(strSql, cnMaster, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockUnspecified)
            Do Until rs.EOF

                ' When either date is missing, both are replaced by the location's g_strUSBStart
                ' and g_strUSBEnd, so a row never gets just one bound. Let -1 is Jet's True.
                If IsDBNull(rs.Fields(1).Value) Or IsDBNull(rs.Fields(2).Value) Then
                    strSql = String.Format("INSERT INTO USBList([Key],[Let],[UseDateS],[UseDateE]) SELECT '{0}',-1,#{1}#,#{2}#", SqlText(rs.Fields(0).Value), g_strUSBStart, g_strUSBEnd)
                Else
                    strSql = String.Format("INSERT INTO USBList([Key],[Let],[UseDateS],[UseDateE]) SELECT '{0}',-1,#{1}#,#{2}#", SqlText(rs.Fields(0).Value), rs.Fields(1).Value, rs.Fields(2).Value)
                End If

                Try
                    cn.Execute(strSql, , -1)
                    iData = iData + 1
                Catch ex As Exception
                    bResult = False
                    g_Log.Print(LL_ERR, " *MakeNewSettingDataMemory() -3: {0}", ex.Message)
                    g_Log.Print(LL_ERR, " *MakeNewSettingDataMemory() -3: {0}", strSql)
                End Try
                rs.MoveNext()
            Loop
            ' += 2016/03/15 使用期限を追加 <--
            rs.Close()
            rs = Nothing

            Application.DoEvents()
        Catch ex As Exception
            bResult = False
        Finally
            Try
                cn.Close()
            Catch ex As Exception
            End Try
            cn = Nothing
        End Try

        Application.DoEvents()
        g_Log.Print(LL_ERR, "  MakeNewSettingDataMemory() 許可: {0} 件", iData)

        Dim strSettingFile As String
        ' The time file is named by swapping .lst for .dat, so Data\Setting.lst gives
        ' Data\Setting.dat. It holds one line of six comma-separated fields, yyyy,MM,dd,HH,mm,ss,
        ' and is written even when the list build failed.
        strSettingFile = strFile.Replace(".lst", ".dat")
        Dim sw As New StreamWriter(New FileStream(strSettingFile, FileMode.Create))
        Dim dtNext As DateTime = DateTime.Now
        sw.WriteLine(dtNext.ToString("yyyy,MM,dd,HH,mm,ss"))
        sw.Close()


        Return bResult

    End Function

    ''' <summary>
    ''' Same build as MakeNewSettingDataMemory, for Setting2.lst. Memories whose Func includes
    ''' authentication (2 or 3) go into UserList with their logon user and domain, and Setting2.dat
    ''' records the build time.
    ''' </summary>
    Public Function MakeNewSettingDataAttest(ByVal cnMaster As ADODB.Connection, _
                                             ByVal strFile As String) As Boolean

        If File.Exists(strFile) Then File.Delete(strFile)

        If Not MakeSettingDBAttest(strFile) Then
            g_Log.Print(LL_ERR, " *MakeNewSettingDataAttest() {0}作成できない", strFile)
            Return False
        End If
        Application.DoEvents()

        Dim iData As Integer = 0
        Dim bResult As Boolean = True
        Dim strData As String
        Dim rs As New ADODB.Recordset
        Dim cn As New ADODB.Connection
        Dim strSql As String
        Try
            cn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strFile & _
                                  ";Jet OLEDB:Database Password=" & DB_PASSWORD
            cn.Open()

            ' The placeholder row carries the text xxx as its ID and an empty domain. As in the
            ' memory list, its failure is only logged.
            strData = "00000000"
            '-- デフォルト（有効な値）
            strSql = String.Format("INSERT INTO UserList([Key],[ID],[Dom]) SELECT '{0}','xxx',''", strData)
            Try
                cn.Execute(strSql, , ADODB.CommandTypeEnum.adCmdText)
            Catch ex As Exception
                g_Log.Print(LL_ERR, " *MakeNewSettingDataAttest() -1: {0}", ex.Message)
            End Try

            ' += 2016/03/15 使用期限を追加 -->
            strSql = "SELECT [ID],[LogonUser],[LogonDom],[UseDateS],[UseDateE] FROM USBData WHERE ((Not [User]='') AND ([Invalid] Is Null) AND [Halt]=0 AND [Func] In (2,3))"

            ' The filter is the same as for the memory list except for Func In (2,3). A failure to
            ' open leaves only the placeholder and returns False.
            rs.Open(strSql, cnMaster, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockUnspecified)
            Do Until rs.EOF

                ' The dates are fields 3 and 4 here, because LogonUser and LogonDom come first. A
                ' missing date again replaces both with the location defaults.
                If IsDBNull(rs.Fields(3).Value) Or IsDBNull(rs.Fields(4).Value) Then
                    strSql = String.Format("INSERT INTO UserList([Key],[ID],[Dom],[UseDateS],[UseDateE]) SELECT '{0}','{1}','{2}',#{3}#,#{4}#", SqlText(rs.Fields(0).Value), SqlText(rs.Fields(1).Value), SqlText(rs.Fields(2).Value), g_strUSBStart, g_strUSBEnd)
                Else
                    strSql = String.Format("INSERT INTO UserList([Key],[ID],[Dom],[UseDateS],[UseDateE]) SELECT '{0}','{1}','{2}',#{3}#,#{4}#", SqlText(rs.Fields(0).Value), SqlText(rs.Fields(1).Value), SqlText(rs.Fields(2).Value), rs.Fields(3).Value, rs.Fields(4).Value)
                End If

                Try
                    cn.Execute(strSql, , -1)
                    iData = iData + 1
                Catch ex As Exception
                    bResult = False
                    g_Log.Print(LL_ERR, " *MakeNewSettingDataAttest() -3: {0}", ex.Message)
                    g_Log.Print(LL_ERR, " *MakeNewSettingDataAttest() -3: {0}", strSql)
                End Try
                rs.MoveNext()
            Loop
            ' += 2016/03/15 使用期限を追加 <--
            rs.Close()
            rs = Nothing

            Application.DoEvents()
        Catch ex As Exception
            bResult = False
        Finally
            Try
                cn.Close()
            Catch ex As Exception
            End Try
            cn = Nothing
        End Try

        Application.DoEvents()

        g_Log.Print(LL_ERR, "  MakeNewSettingDataAttest() 許可: {0} 件", iData)

        Dim strSettingFile As String
        strSettingFile = strFile.Replace(".lst", ".dat")
        Dim sw As New StreamWriter(New FileStream(strSettingFile, FileMode.Create))
        Dim dtNext As DateTime = DateTime.Now
        sw.WriteLine(dtNext.ToString("yyyy,MM,dd,HH,mm,ss"))
        sw.Close()

        Return bResult

    End Function

    ''' <summary>
    ''' Reads a name from strFile. Bytes 0 to 119 are reversed into byInfo, and byte 120 gives the
    ''' name length. The reversed block is decoded as UTF-16 into 60 characters, the characters at
    ''' even positions 0 to 58 are kept (30 in all), and the first Length of them are returned.
    ''' Returns "" when the file cannot be opened.
    ''' </summary>
    Public Function LoadUserName(ByVal strFile As String) As String

        Dim strReturn As String = ""
        Dim byAry() As Byte = New [Byte](200) {}
        Dim byInfo() As Byte = New Byte(120) {}
        Dim i As Integer
        Dim Count As Integer
        Dim Length As Integer
        Dim user As String

        Try
            Dim fs As FileStream = New FileStream(strFile, FileMode.Open, FileAccess.[Read])
            For i = 0 To CInt(fs.Length) - 1
                byAry(i) = CByte(fs.ReadByte())
                ' Reading stops after byte 131, so a longer file is only read that far. A shorter
                ' file leaves the rest of byAry as zeros, so a file under 121 bytes gives length 0
                ' and returns "".
                If i > 130 Then
                    Exit For
                End If
            Next i

            fs.Close()
        Catch ex As Exception
            Return ""
        End Try

        For i = 0 To 119
            byInfo(i) = byAry(119 - i)
        Next i

        Length = byAry(120)

        user = System.Text.Encoding.Unicode.GetString(byInfo, 0, 120)
        Dim userLen As String = ""

        For Count = 0 To 29
            userLen = userLen & (user.Substring(Count * 2, 1))
        Next Count

        strReturn = userLen.Substring(0, Length)
        Return strReturn

    End Function

    ''' <summary>
    ''' Compacts the password-protected Jet file strDBFile in place: JRO writes a compacted copy
    ''' beside it, which is copied back over the original and deleted. For example, Data\Info5.dat
    ''' goes through Data\Info5.ddd. strDBFile must end in .dat so the work name differs, and the
    ''' file must not be open elsewhere. Returns False, logged, on failure.
    ''' </summary>
    Private Function DBCompact1(ByVal strDBFile As String) As Boolean

        Dim bResult As Boolean = True
        '-- 変換前ファイルの名称
        Dim strDBWork As String
        strDBWork = strDBFile.Replace(".dat", ".ddd")
        ' CompactDatabase will not write over an existing file, so a .ddd left from an earlier run
        ' is removed first.
        If File.Exists(strDBWork) Then File.Delete(strDBWork)

        Dim strConFrom As String
        Dim strConTo As String

        strConFrom = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strDBFile & ";Jet OLEDB:Database Password=" & DB_PASSWORD
        strConTo = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strDBWork & ";Jet OLEDB:Database Password=" & DB_PASSWORD
        Dim jetEngine As New JRO.JetEngineClass

        Try
            jetEngine.CompactDatabase(strConFrom, strConTo)
            jetEngine = Nothing
            File.Copy(strDBWork, strDBFile, True)
            File.Delete(strDBWork)
        Catch ex As Exception
            g_Log.Print(LL_INFO, "  DBCompact1() {0} {1}", strDBFile, ex.Message)
            bResult = False
        End Try

        Return bResult

    End Function

    '-- 圧縮
    Public Function DBCompact2(ByVal strDBFile As String) As Boolean

        ' Same in-place compaction for the unprotected log database: USBLog.mdb goes through
        ' USBLog.ddd. strDBFile must end in .mdb so the work name differs from it.
        Dim bResult As Boolean = True
        '-- 変換前ファイルの名称
        Dim strDBWork As String
        strDBWork = strDBFile.Replace(".mdb", ".ddd")
        If File.Exists(strDBWork) Then File.Delete(strDBWork)

        Dim strConFrom As String
        Dim strConTo As String

        strConFrom = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strDBFile & ";"
        strConTo = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strDBWork & ";"

        Dim jetEngine As New JRO.JetEngineClass

        Try
            jetEngine.CompactDatabase(strConFrom, strConTo)
            jetEngine = Nothing
            File.Copy(strDBWork, strDBFile, True)
            File.Delete(strDBWork)
        Catch ex As Exception
            g_Log.Print(LL_INFO, "  DBCompact1() {0} {1}", strDBFile, ex.Message)
            bResult = False
        End Try

        Return bResult
    End Function

    '-- 2016/03/17 指定ファイルのバックアップ   
    Public Function databackup(ByVal file As String, ByVal mode As Boolean, Optional ByVal strServer As String = "", Optional ByVal strShare As String = "") As String

        ' Has three uses. With file "" it only returns a backup name. With mode True it copies the
        ' local Info5.dat to file unless file already exists, so an earlier backup under that name
        ' is kept. With mode False it deletes file. The last two return "".
        If file = "" Then
            ' The name joins INFO_DB, a 14-digit yyyyMMddHHmmss stamp, the server and the share;
            ' server srv and share data$ give <g_DataPath>\Backup\Info5.dat_<stamp>_srv_data$.dat.
            ' The Backup folder is created only when this name is passed back in.
            Return String.Format("{0}\Backup\{1}_{2}_{3}_{4}.dat", g_DataPath, INFO_DB, Now.ToString("yyyyMMddHHmmss"), strServer, strShare)
        End If

        Dim strDir As String
        Dim strFile As String
        strDir = Path.GetDirectoryName(file)
        If Not Directory.Exists(strDir) Then
            Directory.CreateDirectory(strDir)
        End If

        ' Copying happens only when there is a local Info5.dat, that is, between a load and a
        ' save.
        If mode Then
            '-- ファイルが存在しない場合に行う。
            If Not System.IO.File.Exists(file) Then
                strFile = String.Format("{0}\Data\{1}", g_DataPath, INFO_DB)
                If System.IO.File.Exists(strFile) Then
                    System.IO.File.Copy(strFile, file, True)
                End If
            End If
        Else
            If System.IO.File.Exists(file) Then
                Try
                    System.IO.File.Delete(file)
                Catch ex As Exception

                End Try
            End If
        End If

        Return ""

    End Function

    ''' <summary>
    ''' Returns the MD5 of strID's ASCII bytes as 32 uppercase hex digits. ASCII encoding turns each
    ''' non-ASCII character into '?', so IDs that differ only in such characters give the same
    ''' result. Returns "" on any error, such as strID being Nothing.
    ''' </summary>
    Public Function makeMD5(ByVal strID As String) As String
        Try
            Dim bytBuf() As Byte

            bytBuf = System.Text.Encoding.ASCII.GetBytes(strID)

            Dim md5 As New System.Security.Cryptography.MD5CryptoServiceProvider()
            Dim bytHash() As Byte = md5.ComputeHash(bytBuf)

            Dim sb As New System.Text.StringBuilder()
            For Each bytValue As Byte In bytHash
                sb.Append(bytValue.ToString("x2"))
            Next

            Return sb.ToString().ToUpper
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Opens a location's database: TransServerData brings \\server\share\Env\Info5.dat into the
    ''' Data folder and takes the info.lok lock, MakeInfoDB creates an empty one when the share has
    ''' none, ConnectSelectDB opens it into cn and LoadParam reads the location's Setting.ini.
    ''' strFile names a local database to open instead; "" opens the one brought from the share.
    ''' Returns False, after telling the user why, when the share is locked or unreachable.
    ''' </summary>
    Public Function LoadInfoDB(ByVal strServer As String, ByVal strShare As String, ByVal strFile As String, _
                               Optional ByRef cn As ADODB.Connection = Nothing) As Boolean

        Dim strErrMsg As String = ""
        ' A given strFile is opened as it is: no lock is taken and nothing is copied from the
        ' share.
        If strFile = "" Then
            Dim strDir As String = TransServerData(strServer, strShare, True, strErrMsg)
            If strDir = "" Then
                If strErrMsg <> "" Then wbMessageBox(strErrMsg, g_APPName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                Return False
            End If
            strFile = String.Format("{0}\{1}", strDir, INFO_DB)
            ' If creating the empty database fails, the open below fails too and takes the release
            ' path.
            If Not File.Exists(strFile) Then MakeInfoDB(strFile)
        End If

        If Not ConnectSelectDB(cn, strFile) Then
            ' Releases the info.lok that TransServerData took. When strFile was given, no lock is
            ' held, and this call leaves another computer's lock in place.
            CheckExecControler(strServer, strShare, False, 1, False)
            Return False
        End If
        ' LoadParam runs only after a successful open, so the g_ limits switch to the loaded
        ' location only when it can be edited.
        LoadParam(strServer, strShare)
        Return True

    End Function

    ''' <summary>
    ''' Saves a location opened by LoadInfoDB. When bChange is set, Setting.lst (and Setting2.lst
    ''' where the authentication function is on) are rebuilt from cn and everything is sent back to
    ''' the share's Env with TransServerData. cn is closed, and the info.lok lock is released.
    ''' </summary>
    Public Function SaveInfoDB(ByVal strServer As String, ByVal strShare As String, _
                               Optional ByRef cn As ADODB.Connection = Nothing, _
                               Optional ByVal bChange As Boolean = True) As Boolean

        ' When server or share is empty, this returns False at once, so neither the lists, the
        ' upload nor the release happen.
        Dim bResult As Boolean = True
        Dim strErrMsg As String = ""
        If strServer = "" Or strShare = "" Then Return False

        ' The lists are built from cn while it is still open. With bChange False or no cn, any
        ' lists already in Data are left as they are.
        If bChange AndAlso Not IsNothing(cn) Then
            bResult = MakeNewSettingDataMemory(cn, String.Format("{0}\Data\{1}.lst", g_DataPath, DB_MEMORY))
            If g_bFuncAttest Then
                ' The And keeps an earlier failure, so a good Attest build cannot turn a False
                ' from the memory list back into True.
                bResult = MakeNewSettingDataAttest(cn, String.Format("{0}\Data\{1}.lst", g_DataPath, DB_ATTEST)) And bResult
            End If
        End If
        ' cn is closed before TransServerData, because DBCompact1 compacts the local Info5.dat
        ' that cn has open, and Jet cannot compact a file that is still open.
        If Not IsNothing(cn) Then
            Try
                cn.Close()
            Catch ex As Exception
            End Try
            cn = Nothing
        End If

        If bChange Then
            ' An empty return means TransServerData stopped early; the Setting2 copies below still
            ' run.
            If TransServerData(strServer, strShare, False, strErrMsg) = "" Then
                bResult = False
                If strErrMsg <> "" Then wbMessageBox(strErrMsg, g_APPName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            End If
            '-- TransServerData sends Setting.*; the authentication list goes beside it.
            For Each strExt As String In New String() {".lst", ".dat"}
                ' Setting2.lst and Setting2.dat are copied straight over the share's files,
                ' without the .wkf step, and the local ones are deleted. Any failure makes the
                ' result False.
                Dim strLocal As String = String.Format("{0}\Data\{1}{2}", g_DataPath, DB_ATTEST, strExt)
                If File.Exists(strLocal) Then
                    Try
                        File.Copy(strLocal, String.Format("\\{0}\{1}\Env\{2}{3}", strServer, strShare, DB_ATTEST, strExt), True)
                        File.Delete(strLocal)
                    Catch ex As Exception
                        g_Log.Print(LL_ERR, " *SaveInfoDB() [{0}] {1}", strLocal, ex.Message)
                        bResult = False
                    End Try
                End If
            Next
        End If

        ' The lock is released even when bChange is False or saving failed, so a call here always
        ' ends the edit that LoadInfoDB started.
        CheckExecControler(strServer, strShare, False, 1, False)
        Return bResult

    End Function

    ''' <summary>
    ''' A command on cn whose ? marks take the values in order, typed by the value: Date, Integer,
    ''' Boolean, else text. Nothing and DBNull go in as NULL.
    ''' </summary>
    Public Function NewCommand(ByVal cn As ADODB.Connection, ByVal strSql As String, ByVal ParamArray values() As Object) As ADODB.Command
        ' Parameters are unnamed, so binding is purely by position: the n-th value fills the n-th
        ' ? mark.
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = cn
        cmd.CommandText = strSql
        For Each v As Object In values
            Dim iType As ADODB.DataTypeEnum
            ' The type comes from the value's runtime type, so Long, Double and other types go in
            ' as text. Nothing fails every TypeOf test and also gets adVarWChar before becoming
            ' DBNull.
            If TypeOf v Is Date Then
                iType = ADODB.DataTypeEnum.adDate
            ElseIf TypeOf v Is Integer Then
                iType = ADODB.DataTypeEnum.adInteger
            ElseIf TypeOf v Is Boolean Then
                iType = ADODB.DataTypeEnum.adBoolean
            Else
                iType = ADODB.DataTypeEnum.adVarWChar
            End If
            If IsNothing(v) Then v = DBNull.Value
            ' Every parameter is given size 255, so a text value sent through here must fit that
            ' size.
            cmd.Parameters.Append(cmd.CreateParameter("", iType, ADODB.ParameterDirectionEnum.adParamInput, 255, v))
        Next
        Return cmd
    End Function

    ''' <summary>
    ''' Writes a LogData row of the location's database in cn with the UpMode code that FormC
    ''' shows, copying the memory strID's USBData row as it stands. False, logged, on failure.
    ''' </summary>
    Public Function DB_Log(ByVal cn As ADODB.Connection, ByVal iUpMode As Integer, ByVal strID As String) As Boolean
        ' The four ? marks in the SELECT list take Now, this computer's name, the Windows user and
        ' iUpMode, in that order, and the ? in WHERE takes strID. When no USBData row has that ID,
        ' nothing is inserted and True is still returned. A removal must therefore be logged
        ' before its row is deleted.
        Try
            NewCommand(cn, "INSERT INTO LogData([UpDate],[UpHost],[UpUser],[UpMode],[ID],[Purchase],[Maker],[Mode],[Num],[Type],[Invalid],[Note],[User],[PCs],[Halt],[UseDateS],[UseDateE],[Func],[LogonUser],[LogonDom]) " &
                       "SELECT ?,?,?,?,[ID],[Purchase],[Maker],[Mode],[Num],[Type],[Invalid],[Note],[User],[PCs],[Halt],[UseDateS],[UseDateE],[Func],[LogonUser],[LogonDom] FROM USBData WHERE [ID]=?",
                       Now, My.Computer.Name, My.User.Name, iUpMode, strID).Execute()
            Return True
        Catch ex As Exception
            g_Log.Print(LL_ERR, " *DB_Log({0}, {1}) {2}", iUpMode, strID, ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Form4 asks this (through Form1 or Form2) before it keeps a logon user: False when another
    ''' memory in cn already has the same logon user and domain (compared without case).
    ''' </summary>
    Public Function CheckLogonUser(ByVal cn As ADODB.Connection, ByVal strUser As String, ByVal strDomain As String, ByVal strID As String) As Boolean
        ' Jet compares the [ID] text exactly here, while the logon fields below are compared
        ' without case.
        Dim rs As New ADODB.Recordset
        Dim strSQL As String = "SELECT [ID],[LogonUser],[LogonDom] From USBData"
        Dim bResult As Boolean = True
        ' Scans every USBData row and skips the memory's own ID; Null fields become "" through the
        ' & "". A query failure is only logged and leaves the result True. With strUser and
        ' strDomain both "", any other memory without a logon user counts as a match and gives
        ' False.
        Try
            rs.Open(strSQL, cn, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockUnspecified)
            Do Until rs.EOF
                If rs.Fields(0).Value & "" <> strID _
                    AndAlso UCase(rs.Fields(1).Value & "") = UCase(strUser) _
                    AndAlso UCase(rs.Fields(2).Value & "") = UCase(strDomain) Then
                    bResult = False
                End If
                rs.MoveNext()
            Loop
            rs.Close()
        Catch ex As Exception
            g_Log.Print(LL_ERR, " *CheckLogonUser() [{0}] {1}", strSQL, ex.Message)
        End Try
        Return bResult
    End Function

    ''' <summary>
    ''' 参照 of Form1 and Form2: a menu of the own location and those of LocationData, each item's
    ''' Tag its {name, server, share}; the location shown now (strNow) is disabled.
    ''' </summary>
    Public Function NewLocationMenu(ByVal strNow As String, ByVal onClick As EventHandler) As ContextMenuStrip
        Dim menu As New ContextMenuStrip
        ' The own location comes first with MY_GROUP as its text and the own server and share in
        ' its Tag, so a handler reads Tag(1) and Tag(2) the same way for every item.
        menu.Items.Add(MY_GROUP).Tag = New String() {MY_GROUP, g_ServerName, g_ShareName}
        Dim rs As New ADODB.Recordset
        Dim strSQL As String = "SELECT [Name],[Server],[Share] From LocationData Order By [Num]"
        Try
            ' Needs g_cnRef to be open; on failure the menu holds only the own item. The other
            ' rows come in Num order.
            rs.Open(strSQL, g_cnRef, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockUnspecified)
            Do Until rs.EOF
                Dim s() As String = {rs.Fields(0).Value & "", rs.Fields(1).Value & "", rs.Fields(2).Value & ""}
                menu.Items.Add(s(0)).Tag = s
                rs.MoveNext()
            Loop
            rs.Close()
        Catch ex As Exception
            g_Log.Print(LL_ERR, " *NewLocationMenu() [{0}] {1}", strSQL, ex.Message)
        End Try
        For Each item As ToolStripItem In menu.Items
            ' Items are compared by text, so a LocationData row with the same name as strNow is
            ' disabled too. The handler is attached to every item, but a disabled one raises no
            ' Click.
            item.Enabled = (item.Text <> strNow)
            AddHandler item.Click, onClick
        Next
        Return menu
    End Function

End Module

/*
 * Runs a WPF window that drives a session on an encrypted data area kept on a USB stick, in one of
 * two flows chosen by CCommon.g_execMode: with 1 it calls StartProc11, StartProc12 and ExitProc1,
 * otherwise StartProc01, StartProc02 and ExitProc0. Each flow starts in two calls: the first ends
 * by creating CCommon.g_CryptFile and the second reads its MountDrive, so the second is only valid
 * after the first returned true. Window_Loaded must also run before StartProc02, because it
 * creates the file watcher and the server-check timer that StartProc02 starts. While running,
 * WndProc reacts to volume arrival and removal and to power resume, and it calls ForceExit when
 * the stick leaves. Periodic timers and the m_b* flags in this class share state with the static
 * fields of CCommon. Window_Closing runs the matching exit flow once.
 */
using System;
using System.Linq;
using System.Text;
using System.Threading;
using System.Runtime.InteropServices;
using System.Diagnostics;
using System.IO;
using System.ComponentModel;
using Microsoft.VisualBasic.FileIO;
using System.Windows;
using System.Windows.Interop;
using System.Data;
using System.Runtime.CompilerServices;
using Microsoft.Win32;
using System.Windows.Threading;

namespace belneNo
{
    /// <summary>
    /// Uses itself as DataContext, so the bound title and procMsg properties come from this object.
    /// Their setters do not notify, so every assignment in this class is followed by a manual
    /// OnPropertyChanged call with the property name.
    /// </summary>
    public class ccControl : System.Windows.Window, INotifyPropertyChanged
    {
        /// <summary>
        /// Called by initParam to read the OS version. It returns an NTSTATUS, where 0 means
        /// success. The caller must fill dwOSVersionInfoSize first, or the structure is not
        /// accepted.
        /// </summary>
        [DllImport("ntdll.dll", SetLastError = true)]
        static extern int RtlGetVersion([In, Out] ref OSVERSIONINFOEX lpVersionInformation);

        /// <summary>
        /// Bound window title. Window_Loaded sets it together with the window's own Title and then
        /// raises the change by hand.
        /// </summary>
        public string title { get; set; }
        /// <summary>
        /// Progress text shown during the start and exit steps. It is assigned many times, and each
        /// assignment is paired with OnPropertyChanged("procMsg"), because the auto-property raises
        /// nothing itself.
        /// </summary>
        public string procMsg { get; set; }

        public event PropertyChangedEventHandler PropertyChanged;
        /// <summary>
        /// Copies the event to a local before the null test, so a handler removed on another thread
        /// between the test and the call cannot leave a null delegate to invoke.
        /// </summary>
        protected void OnPropertyChanged(string name)
        {
            PropertyChangedEventHandler handler = PropertyChanged;
            if (handler != null)
            {
                handler(this, new PropertyChangedEventArgs(name));
            }
        }


        /// <summary>
        /// Holds the text for the caller to show when a StartProc method returns false. StartProc12
        /// sets it to an empty string when ProcessCheck fails, and StartCheck1 shows its own box
        /// and leaves this field untouched.
        /// </summary>
        public String m_errMsg = "";
        /// <summary>
        /// While empty, Window_Closing closes without a final message box. A non-empty value is
        /// shown only after the exit flow has finished.
        /// </summary>
        private String m_ExitMsg = "";

        /// <summary>
        /// Starts true. ExitProc0 clears it when the stick's root directory has vanished, which
        /// skips ejection and the closing dialog. ExitProc1 reads it to decide whether to launch
        /// wbUSBSys.exe with /D.
        /// </summary>
        private bool m_bUSBReject = true;       // USBメモリを抜き取るか
        /// <summary>
        /// When it is set, ForceExit closes that window instead of this one and then clears the
        /// reference, so a second ForceExit closes this window.
        /// </summary>
        public System.Windows.Window _main_;

        /// <summary>
        /// Stays true until StartProc02 completes, and ExitProc0 sets it back to true first. While
        /// it is true, OnDeviceChange0 ignores removals, so the ejection done during ExitProc0 does
        /// not trigger another forced exit.
        /// </summary>
        private bool m_bInitProc = true;        // 初期化中

        /// <summary>
        /// Set only by OnDeviceChange0 when a foreign volume arrives while CCommon.m_bFormatting is
        /// true. StartProc02 then refuses to continue.
        /// </summary>
        private bool m_bNoOperation = false;    // 処理中に処置しない
        /// <summary>
        /// When true, ExitProc0 skips restoring the write limit, the log transfer to the server,
        /// the wait on the end file and RegChengeMessage.
        /// </summary>
        private bool m_bLogOff = false;         // ログオフ=True
        /// <summary>
        /// Counts consecutive one-second ticks in which the server share was missing, and a
        /// successful tick resets it to zero.
        /// </summary>
        private int m_nConnectErr =0;           // 接続失敗
        /// <summary>
        /// Set when the server check gives up, so ExitProc0 logs the connection error and does not
        /// try to copy the log to the server.
        /// </summary>
        private bool m_bConnectErr = false;     // 接続エラー
        /// <summary>
        /// Set once at the start of Window_Closing. It blocks a second run of the exit flow and
        /// makes timer14_Tick and CheckWindowTitle return at once.
        /// </summary>
        private bool m_bExitProc = false;       // 終了中
        /// <summary>
        /// Set by StartProc01 after the write-limit request and the end-file handshake. It is set
        /// even if the later drive wait fails, so ExitProc0 still sends "USBv2:NG;" and waits on
        /// the end file.
        /// </summary>
        private bool m_bUSBLimit = false;       // USB制限した

        /// <summary>
        /// Created in Window_Loaded, given its path and enabled in StartProc02, and disabled in
        /// ExitProc0. Its events feed FileLog through the two handlers below.
        /// </summary>
        public FileSystemWatcher _watcher;
        /// <summary>
        /// A DispatcherTimer, so _Timer1_Tick runs on the window's dispatcher thread and can call
        /// Close and show message boxes directly.
        /// </summary>
        private DispatcherTimer _Timer1;    // 監視

        /// <summary>
        /// The four System.Threading timers run their callbacks on thread-pool threads, not the UI
        /// thread. StartProc12 creates them, and ExitProc1 disposes any that exist. This one and
        /// m_timer13 are created only when g_iOS is 3.
        /// </summary>
        private Timer m_timer12;
        /// <summary>
        /// Calls CloseAppWindow(false) every 1000 ms, starting at once.
        /// </summary>
        private Timer m_timer13;
        /// <summary>
        /// Created for every g_iOS value, and fires every 500 ms. If one tick runs longer than 500
        /// ms, the next callback can start before it ends.
        /// </summary>
        private Timer m_timer14;
        /// <summary>
        /// Created only when g_iOS is 4, and fires every 500 ms to run timer15_Tick.
        /// </summary>
        private Timer m_timer15;

        /// <summary>
        /// Starts at a fixed time far in the future, so DeleteScreenshots removes nothing until
        /// StartProc12 replaces it with the moment the restrictions finished starting.
        /// </summary>
        private DateTime m_StartTime = DateTime.Parse("2030/1/1");

        /// <summary>
        /// Fills the three flags and the name buffer, and size is the buffer capacity in
        /// characters. The parameterless overload below wraps it and turns any exception into a
        /// false result.
        /// </summary>
        [DllImport("wbWSDll1.dll", CharSet = CharSet.Auto, SetLastError = true)]
        public static extern bool GetAntiVirusInfo(
                                    out bool OK,
                                    out bool val1,
                                    out bool val2,
                                    out bool val3,
                                    StringBuilder name,
                                    int size
        );

        /// <summary>
        /// Reads a user name from the given file into the buffer. LoadUserName calls it with the
        /// eee.dat path on the stick.
        /// </summary>
        [DllImport("wbWSDll1.dll", CharSet = CharSet.Auto, SetLastError = true)]
        public static extern bool GetUSBUser(
                                    string fileName,
                                    StringBuilder userName,
                                    int size
        );

        /// <summary>
        /// Native call whose bool result callers treat as "all devices ejected". The wrapper passes
        /// CCommon.g_strUSBKeyID and CCommon.m_bNoRejectFD.
        /// </summary>
        [DllImport("wbWSDll1.dll", CharSet = CharSet.Auto, SetLastError = true)]
        public static extern bool RejectAllUSB(
                                    string device,
                                    bool rejectFD
        );

        /// <summary>
        /// Receives the mount drive string, a show/hide flag and g_iOS. The one-argument wrapper
        /// skips the call when no data area is mounted.
        /// </summary>
        [DllImport("wbWSDll1.dll", CharSet = CharSet.Auto, SetLastError = true)]
        public static extern void DispChangeExplorer(
                                    string lpDrive,
                                    bool bMount,
                                    int iOS
        );

        /// <summary>
        /// Takes g_iOS. The parameterless wrapper catches a missing export and shows a box instead.
        /// </summary>
        [DllImport("wbWSDll1.dll", CharSet = CharSet.Auto, SetLastError = true)]
        public static extern void RegChengeMessage(int iOS);

        /// <summary>
        /// Network(true) passes the allowed URL list joined with newlines, and Network(false)
        /// passes an empty string.
        /// </summary>
        [DllImport("wbWSDll1.dll", CharSet = CharSet.Auto, SetLastError = true)]
        public static extern bool WFP(bool bON, string ip);

        /// <summary>
        /// Gives the process id that owns a window, so the process can be opened and tested with
        /// IsImmersiveProcess.
        /// </summary>
        [DllImport("user32.dll", SetLastError = true)]
        static extern uint GetWindowThreadProcessId(IntPtr hWnd, out uint lpdwProcessId);

        /// <summary>
        /// Tests whether a process is a Windows Store (immersive) app. The close loops use it so
        /// they act only on such processes.
        /// </summary>
        [DllImport("user32.dll", SetLastError = true)]
        static extern bool IsImmersiveProcess(
                            IntPtr hProcess
        );

        [DllImport("user32.dll", SetLastError = true)]
        static extern IntPtr GetForegroundWindow();

        /// <summary>
        /// Used only in CloseAppWindow when bTerminate is true, with exit code 0 and a handle
        /// opened with full access.
        /// </summary>
        [DllImport("Kernel32.dll", SetLastError = true)]
        static extern bool TerminateProcess(
                                IntPtr hProcess,
                                uint uExitCode
        );

        /// <summary>
        /// Synthesizes keyboard input. In this class dwFlags 0 presses a key and 2
        /// (KEYEVENTF_KEYUP) releases it, with the scan code taken from MapVirtualKey.
        /// </summary>
        [DllImport("user32.dll", SetLastError = true)]
        static extern void keybd_event(
                                byte bVk,
                                byte bScan,
                                uint dwFlags,
                                UIntPtr dwExtraInfo
        );

        /// <summary>
        /// Called with map type 0, which converts a virtual-key code to its scan code for
        /// keybd_event.
        /// </summary>
        [DllImport("user32.dll", SetLastError = true)]
        static extern uint MapVirtualKey(
                                    uint uCode,
                                    uint uMapType
        );

        /// <summary>
        /// CheckWindowTitle uses it to find the owner of a save dialog and decide whether that
        /// dialog may stay open.
        /// </summary>
        [DllImport("user32.dll", SetLastError = true)]
        static extern IntPtr GetParent(IntPtr hWnd);

        /// <summary>
        /// Calls the delegate once for each top-level window and stops early only if the delegate
        /// returns false.
        /// </summary>
        [DllImport("user32.dll", SetLastError = true)]
        static extern bool EnumWindows(
                                EnumWindowsDelegate lpEnumFunc,
                                IntPtr lparam
        );
        /// <summary>
        /// Returning false from a callback of this type stops EnumWindows. CloseShutdownDialogProc
        /// never does, so every window is visited.
        /// </summary>
        private delegate bool EnumWindowsDelegate(IntPtr hWnd, IntPtr lparam);   // Callback methodの型定義

        [DllImport("user32.dll", SetLastError = true)]
        public static extern bool IsWindow(IntPtr hWnd);
        [DllImport("user32.dll", SetLastError = true)]
        public static extern bool IsWindowVisible(IntPtr hWnd);

        /// <summary>
        /// WM_DEVICECHANGE event code sent after a device has been removed. WndProc reads the event
        /// code from wParam.
        /// </summary>
        private const uint DBT_DEVICEREMOVECOMPLETE = 0x8004;
        private const uint DBT_DEVICEARRIVAL = 0x8000;
        /// <summary>
        /// dbcv_devicetype value for a logical volume. Only broadcasts with this type have a
        /// drive-letter mask that the handlers read.
        /// </summary>
        private const uint DBT_DEVTYP_VOLUME = 2;
        /// <summary>
        /// OnPowerBroadcast returns at once for this event without vetoing the suspend.
        /// </summary>
        private const uint PBT_APMQUERYSUSPEND = 0;
        /// <summary>
        /// On this event, OnPowerBroadcast checks whether the code file on the stick still exists.
        /// </summary>
        private const uint PBT_APMRESUMESUSPEND = 7;
        /// <summary>
        /// Alt+key combinations, including Alt+F4, arrive as this message. WndProc swallows it when
        /// the key is F4.
        /// </summary>
        private const int WM_SYSKEYDOWN = 0x0104;
        /// <summary>
        /// System-menu Close command, which arrives through WM_SYSCOMMAND in wParam.
        /// </summary>
        private const int SC_CLOSE = 0xF060;

        /// <summary>
        /// Mirrors the Windows volume broadcast: the first three fields form the common header, and
        /// dbcv_unitmask has bit 0 for drive A, bit 1 for B, and so on up to Z.
        /// </summary>
        [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Auto)]
        private struct DEV_BROADCAST_VOLUME
        {
            public uint dbcv_size;
            public uint dbcv_devicetype;
            public uint dbcv_reserved;
            public uint dbcv_unitmask;
        }

        /// <summary>
        /// Matches the Unicode layout RtlGetVersion fills, including the 128-character service-pack
        /// string, so Marshal.SizeOf gives the size the API expects.
        /// </summary>
        [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
        private struct OSVERSIONINFOEX
        {
            public uint dwOSVersionInfoSize;
            public uint dwMajorVersion;
            public uint dwMinorVersion;
            public uint dwBuildNumber;
            public uint dwPlatformId;
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 128)]
            public string szCSDVersion;
            public ushort wServicePackMajor;
            public ushort wServicePackMinor;
            public ushort wSuiteMask;
            public byte wProductType;
            public byte wReserved;
        }

        /// <summary>
        /// Creates the file watcher and the server timer and hooks WndProc. The window handle
        /// exists only once the window is loaded, so these must run here and before StartProc02.
        /// </summary>
        protected void Window_Loaded(object sender, RoutedEventArgs e)
        {
            // WM_DEVICECHANGEを受信するイベントハンドラを追加
            HwndSource hWndSource=HwndSource.FromHwnd(new WindowInteropHelper(this).Handle);
            // From here on, WndProc sees every message to this window. Setting handled to true in
            // it stops WPF's default processing of that message.
            hWndSource.AddHook(new HwndSourceHook(WndProc));

            // プロパティ使用設定
            this.DataContext = this;
            // Title sets the real window caption, and title feeds the binding, which learns of the
            // change only from the OnPropertyChanged call that follows.
            Title = CCommon.g_AppName;
            title = CCommon.g_AppName;
            OnPropertyChanged("title");

            /* =============================================
            * ファイルの監視設定
            ============================================= */
            _watcher= new FileSystemWatcher();

            // 変更通知フィルタ
            _watcher.NotifyFilter = NotifyFilters.FileName
                                 | NotifyFilters.LastWrite;

            // 全てのファイルを監視
            _watcher.Filter = "";

            // サブキレクトの変更を監視する
            _watcher.IncludeSubdirectories = true;

            // イベントハンドラ
            _watcher.Changed += new FileSystemEventHandler(_watcher_Changed);
            // Created and Deleted share the Changed handler, which turns e.ChangeType into the
            // mode number that FileLog records.
            _watcher.Created += new FileSystemEventHandler(_watcher_Changed);
            _watcher.Deleted += new FileSystemEventHandler(_watcher_Changed);

            // Renames get their own handler because RenamedEventArgs carries both the old and the
            // new path.
            _watcher.Renamed += new RenamedEventHandler(_watcher_Renamed);

            /* =============================================
            * サーバー監視設定
            ============================================= */
            _Timer1 = new DispatcherTimer();
            // Checks once per second. With the threshold of 6 in _Timer1_Tick, the app shuts down
            // about six seconds after the share stops answering.
            _Timer1.Interval = new TimeSpan(0, 0, 1);
            // The timer is only configured here. StartProc02 starts it and ExitProc0 stops it.
            _Timer1.Tick += new EventHandler(_Timer1_Tick);
        }

        /*----------------------------------------------------
                    サーバーの接続監視
            引数
                sender  : System.Object 
                e       : EventArgs 
            備考
        ----------------------------------------------------*/
        private void _Timer1_Tick(object sender, EventArgs e)
        {
            // サーバーなし
            if (!Directory.Exists(CCommon.m_strServerPath))
            {
                // Only consecutive misses count. For example, if the share disappears, ticks 1 to
                // 5 raise the counter to 5, and the sixth tick reaches 6, writes an operation log
                // line, shows a box and closes the window.
                m_nConnectErr++;
                if (m_nConnectErr >= 6)
                {
                    // Stopped before the message box, so no further ticks run while the box is
                    // open or while the window is closing.
                    _Timer1.Stop();

                    // Set before Close so that ExitProc0, run from Window_Closing, knows the
                    // server is unreachable and skips the log transfer.
                    m_bConnectErr = true;
                    OperationLog("ネットワークの異常を検知");
                    CCommon.wbMessageBox(this, "ネットワークの異常を検知しましたので、終了します。", CCommon.g_AppName, MessageBoxButton.OK);

                    Close();
                    return;
                }
            }
            else
            {
                // A single successful check clears the run of failures.
                m_nConnectErr = 0;
            }
        }

        /*----------------------------------------------------
                    ファイルアクセス監視
            引数
                sender  : System.Object 
                e       : FileSystemEventArgs 
            備考
        ----------------------------------------------------*/
        private void _watcher_Changed(object sender, FileSystemEventArgs e)
        {
            // Maps change types to the codes written in the log: 1 created, 2 deleted, 3 changed.
            // Renames use 4 and 5 in _watcher_Renamed, and any other type would stay 0.
            int mode = 0;
            switch (e.ChangeType)
            {
                case WatcherChangeTypes.Changed:
                    mode = 3;
                    break;
                case WatcherChangeTypes.Created:
                    mode = 1;
                    break;
                case WatcherChangeTypes.Deleted:
                    mode = 2;
                    break;
            }

            // フォルダの更新はスルー
            if (mode == 3)
            {
                // Directories also raise Changed when their contents change. Those events are
                // dropped, but folder creation and deletion still reach the log.
                if (Directory.Exists(e.FullPath))
                {
                    // 更新は無視
                    return;
                }
            }
            // Appends a "time, C, mode, path" line to the session log. FileLog does nothing while
            // CCommon.m_strLogFile is empty.
            FileLog(mode, e.FullPath);
        }

        /*----------------------------------------------------
                    ファイルアクセス監視
            引数
                sender  : System.Object 
                e       : RenamedEventArgs 
            備考
        ----------------------------------------------------*/
        private void _watcher_Renamed(object sender, RenamedEventArgs e)
        {
            // A rename becomes two lines: mode 4 with the old path, then mode 5 with the new one.
            FileLog(4, e.OldFullPath);
            FileLog(5, e.FullPath);
        }

        /*----------------------------------------------------
                コールバック
            引数
                hwnd  : System.IntPtr
                msg   : Int32
                wParam: System.IntPtr
                lParam: System.IntPtr
                handled:Boolean 
            戻り値
                System.IntPtr
            備考
        ----------------------------------------------------*/
        private IntPtr WndProc(IntPtr hwnd, int msg, IntPtr wParam, IntPtr lParam, ref Boolean handled)
        {
            // Handles only the messages below. For all others, handled stays false and WPF
            // continues with its default processing.
            switch (msg)
            {
                // WM_QUERYENDSESSION
                case (int)CCommon.WM.WM_QUERYENDSESSION:
                    // The query to end the session is logged and marked handled, so this window
                    // answers it with the zero result returned at the end instead of the default
                    // handling.
                    CCommon.g_log.Print(0, "> WM_QUERYENDSESSION()");
                    handled = true;
                    break;
                // WM_ENDSESSION
                case (int)CCommon.WM.WM_ENDSESSION:
                    // Only logged. The session-end message is not marked handled, so default
                    // processing still runs.
                    CCommon.g_log.Print(0, "> WM_ENDSESSION({0},{1})",wParam.ToString(),lParam.ToString());
                    break;
                // SC_CLOSE 閉じる
                case (int)CCommon.WM.WM_SYSCOMMAND:
                    // The title-bar close button and the system menu's Close send SC_CLOSE.
                    // Swallowing it means the window closes only when code calls Close.
                    if (wParam.ToInt32() == SC_CLOSE)
                    {
                        handled = true;
                    }
                    break;

                case WM_SYSKEYDOWN:
                    // Blocks Alt+F4 in addition to SC_CLOSE.
                    if (wParam.ToInt32() == (int)CCommon.VK.F4)
                    {
                        handled = true;
                    }
                    break;

                // 制限
                case (int)CCommon.WM.WM_DEVICECHANGE:
                    // With g_execMode 1, only volume removals act, through OnDeviceChange1;
                    // arrivals are just logged. The other mode passes both, for volumes only, to
                    // OnDeviceChange0 with 0 for arrival and 1 for removal.
                    if (CCommon.g_execMode == 1)
                    {
                        // wParam carries the device event code, and lParam points to a broadcast
                        // whose header states its device type.
                        uint eventType = (uint)wParam;

                        // For example, unplugging a volume with unit mask 0x10 (drive E) gives
                        // DBT_DEVICEREMOVECOMPLETE with dbcv_unitmask 16.
                        switch (eventType)
                        {
                            case DBT_DEVICEARRIVAL:
                                {
                                    // The arrival is only written to the debug log. In this mode a
                                    // new device does not end the session.
                                    DEV_BROADCAST_VOLUME obj = (DEV_BROADCAST_VOLUME)Marshal.PtrToStructure(lParam, typeof(DEV_BROADCAST_VOLUME));
                                    CCommon.g_log.Print(0, "> WM_DEVICECHANGE DBT_DEVICEARRIVAL {0}", obj.dbcv_unitmask.ToString());
                                }
                                break;
                            case DBT_DEVICEREMOVECOMPLETE:
                                {
                                    DEV_BROADCAST_VOLUME obj = (DEV_BROADCAST_VOLUME)Marshal.PtrToStructure(lParam, typeof(DEV_BROADCAST_VOLUME));
                                    CCommon.g_log.Print(0, "> WM_DEVICECHANGE DBT_DEVICEREMOVECOMPLETE {0}", obj.dbcv_unitmask.ToString());
                                    // Only volume removals are passed on, so other removed devices
                                    // are logged without any effect.
                                    if (obj.dbcv_devicetype == DBT_DEVTYP_VOLUME)
                                        OnDeviceChange1(obj.dbcv_unitmask);
                                }
                                break;
                        }
                    }
                    else
                    {
                        // Unlike mode 1, this branch does not log the raw event, and it hands both
                        // arrivals and removals to OnDeviceChange0.
                        uint eventType = (uint)wParam;

                        switch (eventType)
                        {
                            // 到着
                            case DBT_DEVICEARRIVAL:
                                {
                                    DEV_BROADCAST_VOLUME   obj = (DEV_BROADCAST_VOLUME)Marshal.PtrToStructure(lParam, typeof(DEV_BROADCAST_VOLUME));
                                    // Arrival is passed as mode 0, together with the mask of the
                                    // drive letters that appeared.
                                    if (obj.dbcv_devicetype == DBT_DEVTYP_VOLUME)
                                        OnDeviceChange0(0,obj.dbcv_unitmask);
                                }
                                break;
                            // 除去
                            case DBT_DEVICEREMOVECOMPLETE:
                                {
                                    DEV_BROADCAST_VOLUME   obj = (DEV_BROADCAST_VOLUME)Marshal.PtrToStructure(lParam, typeof(DEV_BROADCAST_VOLUME));
                                    // Removal is passed as mode 1. OnDeviceChange0 ignores it
                                    // while m_bInitProc or CCommon.m_bFormatting is true.
                                    if (obj.dbcv_devicetype == DBT_DEVTYP_VOLUME)
                                        OnDeviceChange0(1,obj.dbcv_unitmask);
                                }
                                break;
                        }
                    }
                    break;

                // 電源制御
                case (int)CCommon.WM.WM_POWERBROADCAST:
                    // wParam holds the power event code, and lParam holds the event's data.
                    CCommon.g_log.Print(0, "> WM_POWERBROADCAST  {0} , {1}" , wParam.ToString() , lParam.ToString());
                    // Not marked handled, so the default processing of the power message still
                    // runs.
                    OnPowerBroadcast((int)wParam, (int)lParam);
                    break;
            }

            // Returns zero for every message. This value is used only where handled was set to
            // true.
            return IntPtr.Zero;
        }


        /*----------------------------------------------------
                    Mainを終了する
            引数
                なし
            戻り値
                なし
            備考
        ----------------------------------------------------*/
        private void ForceExit()
        {
            // Any exception from Close is swallowed, so a device or power handler that calls this
            // while the window is already shutting down returns quietly.
            try
            {
                // When _main_ is set, it is closed instead of this window and the reference is
                // cleared, so a second call falls through to Close on this window.
                if (_main_!=null)
                {
                    _main_.Close();
                    _main_ = null;
                }
                else
                {
                    Close();
                }
            }
            catch (Exception) { }
        }

        /*----------------------------------------------------
                    終了処理
            引数
                sender : System.Object
                e      : System.ComponentModel.CancelEventArgs 
            戻り値
                なし
            備考
        ----------------------------------------------------*/
        protected void Window_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            // Runs the exit flow once. e.Cancel is never set, so the close always goes ahead after
            // the flow returns.
            CCommon.g_log.Print(0, "  ccControl Window_Closing()");
            // A second Closing event, for example from a later ForceExit, skips the whole exit
            // flow.
            if (m_bExitProc)
            {
                return;
            }
            // Set before the exit flow runs, which also makes timer14_Tick and CheckWindowTitle
            // stop their work at once.
            m_bExitProc = true;
            CCommon.debugMsg("呼ばれる");
            // Uses the same g_execMode test as WndProc: 1 pairs with StartProc11/StartProc12 and
            // ExitProc1, and any other value pairs with StartProc01/StartProc02 and ExitProc0.
            if (CCommon.g_execMode == 1)
            {
                ExitProc1();
            }
            else
            {
                ExitProc0();
            }
            // Set by the device handlers before ForceExit.
            if (m_ExitMsg != "")
            {
                // Shown after the exit flow, so by then the data area is already released and the
                // USB steps are done.
                CCommon.wbMessageBox(this, m_ExitMsg, CCommon.g_AppName);
            }
        }

        /*----------------------------------------------------
                パラメータを取得 [wbSecureStartup]
            引数
                なし
            戻り値
                なし
            備考
        ----------------------------------------------------*/
        private bool initParam()
        {
            // Fills the host and user names, then maps the OS version to g_iOS. The value -1
            // remains for any version not listed below.
            CCommon.g_strHost = Environment.MachineName;
            CCommon.g_strUser = Environment.UserName;
            CCommon.g_iOS = -1;

            OSVERSIONINFOEX osInfo = new OSVERSIONINFOEX();
            // RtlGetVersion checks this size field, so it must be set before the call.
            osInfo.dwOSVersionInfoSize = (uint)Marshal.SizeOf(osInfo);
            // Unlike GetVersionEx, RtlGetVersion reports the real version even when the
            // application has no compatibility manifest.
            int result = RtlGetVersion(ref osInfo);
            // A status of 0 means the structure was filled. Any failure returns false and leaves
            // g_iOS at -1.
            if (result == 0)
            {
                // Platform 2 is VER_PLATFORM_WIN32_NT. On any other platform g_iOS stays -1, but
                // the method still returns true.
                if (osInfo.dwPlatformId == 2)
                {
                    switch (osInfo.dwMajorVersion)
                    {
                        // XP , 2003 Server
                        case 5:
                            // Only 5.1 maps to 0. Version 5.2 leaves g_iOS at -1.
                            if (osInfo.dwMinorVersion == 1)
                            {
                                CCommon.g_iOS = 0;
                            }
                            break;
                        // Vista , Server 2008 , 2008 R2
                        case 6:
                            // Major version 6 maps minor 0 to 1, minor 1 to 2, and minors 2 and 3
                            // both to 3. Other minors leave -1.
                            switch (osInfo.dwMinorVersion)
                            {
                                // Vista
                                case 0:
                                    CCommon.g_iOS = 1;
                                    break;
                                // 7
                                case 1:
                                    CCommon.g_iOS = 2;
                                    break;
                                // 8 
                                case 2:
                                    CCommon.g_iOS = 3;
                                    break;
                                // 8.1
                                case 3:
                                    CCommon.g_iOS = 3;
                                    break;
                            }
                            break;
                        // 10
                        case 10:
                            // Version 10.0 maps to 4. The build number is not read, so any system
                            // that reports 10.0 is treated the same.
                            switch (osInfo.dwMinorVersion)
                            {
                                // 10
                                case 0:
                                    CCommon.g_iOS = 4;
                                    break;
                            }
                            break;
                    }
                }
                // Returns true whenever RtlGetVersion succeeded, even if g_iOS stayed -1.
                // StartProc01 and StartProc11 ignore the result.
                return true;
            }
            return false;
        }

        #region 共通処理
        /*----------------------------------------------------
                    エクスプローラを閉じる
            引数
                Int
            戻り値
                なし
            備考
        ----------------------------------------------------*/
        private void CloseExplorerWindow(int count)
        {
            // Posts WM_CLOSE to Explorer folder windows of two classes, one class after the other.
            IntPtr hWnd;
            int    nCount;

            // FindWindow returns the first match, so a window that ignores WM_CLOSE is found again
            // each pass. The counter caps each class at count + 1 posts: with count 100, the loop
            // ends after 101 posts, about 20 seconds of 200 ms sleeps.
            nCount = 0;
            while (true)
            {
                // The loop ends early once no window of this class remains.
                hWnd = CCommon.FindWindow("ExploreWClass", null);
                if (hWnd==IntPtr.Zero)
                {
                    break;
                }
                // PostMessage does not wait for the window to close, so the 200 ms sleep gives it
                // time to close before the next search.
                CCommon.PostMessage(hWnd, (uint)CCommon.WM.WM_CLOSE,    IntPtr.Zero,IntPtr.Zero);
                Thread.Sleep(200);
                nCount++;
                if (nCount>count)
                {
                    break;
                }
            }

            // The counter is reset, so the second class gets its own full set of attempts.
            nCount = 0;
            while (true)
            {
                // A second Explorer folder window class, handled the same way as the first.
                hWnd = CCommon.FindWindow("CabinetWClass", null);
                if (hWnd==IntPtr.Zero)
                {
                    break;
                }
                CCommon.PostMessage(hWnd, (uint)CCommon.WM.WM_CLOSE,    IntPtr.Zero,IntPtr.Zero);
                Thread.Sleep(200);
                nCount++;
                if (nCount > count)
                {
                    break;
                }
            }
        }

        /*----------------------------------------------------
                    電源へのメッセ－ジ
            引数
                Int PowerEvent
                Int EventData
            戻り値
                なし
            備考
        ----------------------------------------------------*/
        private void OnPowerBroadcast(int PowerEvent, int EventData)
        {
            // スリープ検知
            if (PowerEvent == PBT_APMQUERYSUSPEND)
            {
                // Suspend requests are neither logged here nor refused.
                return;
            }
            // ウェーク検知
            if (PowerEvent == PBT_APMRESUMESUSPEND)
            {
                // USBデバイスが抜き取られたか
                if (!File.Exists(CCommon.g_codeFile))
                {
                    // After waking, a missing code file is taken to mean the stick was removed
                    // during sleep. ForceExit runs without setting m_ExitMsg, so no extra box is
                    // shown.
                    CCommon.g_log.Print(0, "  OnPowerBroadcast 抜き取られている");
                    ForceExit();
                    return;
                }
            }
        }

        /*----------------------------------------------------
                USBドライブ内のファイルを読み込んで、AntiVirusを機能させる
            引数
                drive   : String 
            備考
                開発には使用できない
        ----------------------------------------------------*/
        private void CheckUSBFile(string drive)
        {
            // Opens every file on the drive for reading and queries its size, without reading any
            // data. StartProc02 calls it on the data area only when antivirus auto-scan and the
            // host's USBScan setting are both on.
            string path;
            string[] strFiles;
            IntPtr hWorkFile;

            // The drive string gets a trailing backslash to form the search root.
            path = drive+"\\";

            // Lists files in all subdirectories in one call before any is opened.
            strFiles = Directory.GetFiles(path,"*",System.IO.SearchOption.AllDirectories);
            foreach (string fname in strFiles)
            {
                // Skips files removed between the listing and this point.
                if (!File.Exists(fname))
                {
                    continue;
                }
                // Opens with read access and read sharing, as an existing normal file.
                hWorkFile = CCommon.CreateFile(fname,
                                               CCommon.GENERIC_READ,
                                               CCommon.FILE_SHARE_READ,
                                               0,
                                               (uint)CCommon.OpenFile.OPEN_EXISTING,
                                               0x80,    // FILE_ATTRIBUTE_NORMAL
                                               0);
                // もしファイルのオープンができなかったら。
                if (hWorkFile == new IntPtr(-1))
                {
                    // An INVALID_HANDLE_VALUE result (-1) means the file could not be opened, so
                    // it is skipped.
                    continue;
                }
                // The size is discarded. The call exists only to touch the open file before its
                // handle is closed.
                CCommon.GetFileSize(hWorkFile, IntPtr.Zero);
                // Each handle is closed before the next file is opened, so only one file is open
                // at a time.
                CCommon.CloseHandle(hWorkFile);
            }
        }

        #endregion

        #region USB抜き取り
        /*----------------------------------------------------
                ウイルス対策情報の取得
            引数
                なし
            戻り値
                bool : True 成功
                       False 失敗
            備考
        ----------------------------------------------------*/
        private bool GetAntiVirusInfo()
        {
            // Catches the exception the native call throws when the DLL or the export is missing,
            // writes a log line and reports failure.
            try
            {
                bool bOK;
                // Buffer of 1024 characters for the product name, with its capacity passed as the
                // size.
                StringBuilder strName = new StringBuilder(1024);

                // Writes directly into the CCommon flags that CheckRunClient later compares with
                // the host's AntiVirus1, AntiVirus2 and AntiVirus3 settings. The first out value
                // is not used.
                bool ret = GetAntiVirusInfo(out bOK, out CCommon.m_bAntiVirus1, out CCommon.m_bAntiVirus2, out CCommon.m_bAntiVirus3, strName, strName.Capacity);

                // The three flags are logged as presence, automatic scanning and current pattern.
                // An empty label means false.
                CCommon.g_log.Print(0, "  ウイルス対策:{0}", (CCommon.m_bAntiVirus1) ?"あり":"");
                CCommon.g_log.Print(0, "  名前        :{0}", strName.ToString());
                CCommon.g_log.Print(0, "  自動スキャン:{0}", (CCommon.m_bAntiVirus2) ? "です" : "");
                CCommon.g_log.Print(0, "  最新パターン:{0}", (CCommon.m_bAntiVirus3) ? "です" : "");
                // StartProc01 ignores this result. Only the flags it filled affect the flow.
                return ret;
            }
            catch
            {
                // On this path the CCommon flags keep whatever values they had before.
                CCommon.g_log.Print(0, "* GetAntiVirusInfo() DLL Error");
                return false;
            }
        }
        #endregion

        #region 接続と除去
        /*----------------------------------------------------
                デバイス変更処理(original)
            引数
                Flg :UInt  
            戻り値
                なし
            備考
        ----------------------------------------------------*/
        private void OnDeviceChange0(int mode,uint Flg)
        {
            // mode 0 is arrival and 1 is removal, and Flg is the drive-letter bit mask from the
            // broadcast. Every path that does not return early ends in ForceExit with m_ExitMsg
            // set.
            uint flag = Flg;

            if (mode == 1)      // 除去
            {
                // Removals during start-up, during exit (which sets m_bInitProc again) or while
                // formatting are ignored entirely.
                if (m_bInitProc || CCommon.m_bFormatting)
                {
                    return;
                }

                bool     bErr = false;                  // デバイスの強制抜き取り
                // Walks 26 bits from A upward, shifting the mask right each step. For example, Flg
                // 0x14 has bits 2 and 4 set and yields "C:" and "E:".
                for (int pos = 0; pos < 26; pos++)
                {
                    if ((flag & 1) == 1)
                    {
                        // 0x41 is 'A', so pos 4 gives "E:".
                        string strDrive = string.Format("{0}:", (char)(pos + 0x41));
                        // Compares the first two characters of the drive and of the code file
                        // path, ignoring case, so "E:" matches "e:\...".
                        if (string.Compare(strDrive, 0, CCommon.g_codeFile, 0, 2, true) == 0)
                        {
                            bErr = true;
                        }
                    }
                    flag >>= 1;
                }
                // Only losing the stick that holds the code file forces an exit. Removal of any
                // other volume is just logged.
                if (bErr)
                {
                    CCommon.g_log.Print(0, "> デバイス強制抜き取り[{0}]", Flg.ToString());
                }
                else
                {
                    CCommon.g_log.Print(0, "> デバイス抜き取り[{0}]", Flg.ToString());
                    return;
                }

                // The operation log records the forced removal before the shared exit code below
                // runs.
                OperationLog("使用中にデバイスの抜き取りを検知");
            }
            else                // device add
            {
                bool bErr = false;              // デバイスの追加

                // Every newly arrived letter is checked. One foreign drive is enough to set bErr.
                for (int pos = 0; pos < 26; pos++)
                {
                    if ((flag & 1) == 1)
                    {
                        string strDrive;
                        // Builds "X:\" but compares only the first two characters, so the trailing
                        // backslash has no effect on the match.
                        strDrive = string.Format("{0}:\\", (char)(pos + 0x41));
                        CCommon.g_log.Print(0, "> デバイス追加 [{0}]" , strDrive);
                        // The stick itself arriving again is logged and allowed.
                        if (string.Compare(strDrive, 0, CCommon.g_codeFile, 0, 2, true) == 0)
                        {
                            CCommon.g_log.Print(0, "  デバイス追加 暗号化USBドライブ");
                        }
                        else if (CCommon.g_CryptFile != null && string.Compare(strDrive, 0, CCommon.g_CryptFile.MountDrive, 0, 2, true) == 0)
                        {
                            // The data area's own mount drive appearing is allowed. This check is
                            // skipped while g_CryptFile is null.
                            CCommon.g_log.Print(0, "  デバイス追加 暗号化ファイルドライブ");
                        }
                        else
                        {
                            CCommon.g_log.Print(0, "> デバイス追加を検知");
                            // A foreign volume is recorded in the operation log before the
                            // formatting check.
                            OperationLog("使用中にデバイスの追加を検知");
                            // 作成中
                            if (CCommon.m_bFormatting)
                            {
                                // During formatting there is no forced exit. The flag makes
                                // StartProc02 fail later, and RejectAllUSB is asked to eject
                                // devices now.
                                m_bNoOperation = true;
                                RejectAllUSB();
                            }
                            else
                            {
                                // Outside formatting, the foreign drive leads to the forced exit
                                // below.
                                bErr = true;
                            }
                        }
                    }
                    flag >>= 1;
                }
                // Without a foreign drive the method returns, so arrivals of the stick or the
                // mount drive alone change nothing.
                if (!bErr)
                {
                    return;
                }
            }
            // 不正なデバイスによる省略処理
            CCommon.g_log.Print(0, "  デバイスに関する異常を検知 強制終了します");
            // Window_Closing shows this text after the exit flow has run.
            m_ExitMsg = "デバイスに関する異常を検知しましたので、終了しました。";
            // Closes the main window if it is set, otherwise this one, and that triggers
            // Window_Closing.
            ForceExit();
        }
        #endregion

        #region クラアントモード処理
        /*----------------------------------------------------
            初期化処理1
            引数
                なし
            戻り値
                なし
            備考
        ----------------------------------------------------*/
        public bool StartProc01()
        {
            // First start step of the non-1 mode. Each failure sets m_errMsg and returns false,
            // leaving later steps unrun. The waits block the calling thread: up to about 20
            // seconds per Explorer class, 30 seconds for the end file, 20 for the drive and about
            // 60 for the write test.
            CCommon.g_log.Print(0, "  StartProc01 [初期化]");
            procMsg = "初期化しています";
            OnPropertyChanged("procMsg");
            // The result is ignored, so g_iOS may be -1 from here on.
            initParam();

            CCommon.g_log.Print(0, "  StartProc01 [共通]");
            // Must come before the server check, because it fills CCommon.m_strServerPath from
            // Setting.ini and opens the session log.
            initParam0();

            CCommon.g_log.Print(0, "  StartProc01 [終了の抑制]");
            // Sends "PROG:ON" through CCommon.SendPipe. A failed send stops start-up with the
            // system-error message.
            if (!CCommon.SendPipe("PROG:ON"))
            {
                // The same system-error text is used for every pipe failure in this class.
                m_errMsg = "システム異常です。\r\nアプリを終了し、パソコンを再起動してください。";
                return false;
            }

            CCommon.g_log.Print(0, "  StartProc01 [接続確認]");
            procMsg = "サーバーへの接続を確認しています";
            OnPropertyChanged("procMsg");
            // The server share must be reachable before anything on the stick is changed.
            if (!Directory.Exists(CCommon.m_strServerPath))
            {
                m_errMsg = string.Format("サーバー( {0} )に接続できません。", CCommon.m_strServer);
                return false;
            }

            CCommon.g_log.Print(0, "  StartProc01 [USBメモリの確認]");
            procMsg = "USBメモリの確認をしています";
            OnPropertyChanged("procMsg");
            // Checks the file sizes listed in ggg.dat, which is the pre-encryption system check.
            if (!CheckUSBSystem01())
            {
                m_errMsg = string.Format("管理機能で「USBメモリの初期化」をしてください。");
                return false;
            }
            // Fails on the first folder or file on the stick's root that is neither built in nor
            // on the exception list.
            if (!CheckUSBSystem02())
            {
                m_errMsg = string.Format("USBメモリ内に不要なファイルがあります。\r\n管理機能で「USBメモリの初期化」をしてください。");
                return false;
            }

            CCommon.g_log.Print(0, "  StartProc01 [エクスプローラの終了]");
            procMsg = "エクスプローラを終了しています";
            OnPropertyChanged("procMsg");
            // Closes Explorer windows, with up to 101 attempts for each of the two window classes.
            CloseExplorerWindow(100);

            CCommon.g_log.Print(0, "  StartProc01 [ウイルス対策情報取得]");
            procMsg = "ウイルス対策情報を取得しています";
            OnPropertyChanged("procMsg");
            // Fills the CCommon antivirus flags that CheckRunClient reads next, so it must run
            // first.
            GetAntiVirusInfo();

            CCommon.g_log.Print(0, "  StartProc01 [クライアントの実行許可]");
            // CheckRunClient writes its own m_errMsg. It also sets CCommon.m_bAllowMenteMenu,
            // which the next check reads.
            if (!CheckRunClient())
            {
                return false;
            }

            // 作成許可がなく、作成されていない
            if (!CCommon.m_bAllowMenteMenu && !File.Exists(CCommon.g_codeFile))
            {
                // This applies only when the code file is also missing. An existing code file lets
                // start-up continue without permission.
                m_errMsg = "データ領域の作成が許可されていません。\r\n\r\n管理者に相談してください。";
                return false;
            }

            CCommon.g_log.Print(0, "  StartProc01 [USBメモリの取り出し]");
            // The initial true is overwritten by the result of RejectAllUSB.
            bool bReMount = true;
            procMsg = "USBデバイスを取り出しています";
            OnPropertyChanged("procMsg");
            bReMount = RejectAllUSB();
            // False from the native eject call is taken to mean some USB device could not be
            // removed.
            if (!bReMount)
            {
                m_errMsg = "取り出しできないUSBデバイスがあるため、使用できません。";
                return false;
            }
            // A one-second pause after ejecting, before the write-limit request.
            Thread.Sleep(1000);

            CCommon.g_log.Print(0, "  StartProc01 [USB書き込み制限を解除]");
            procMsg = "制限を変更しています";
            OnPropertyChanged("procMsg");
            // Builds "USBv2:OK;" followed by the key id of the stick.
            string  str = string.Format("USBv2:OK;{0}",CCommon.g_strUSBKeyID);
            if (!CCommon.SendPipe(str))
            {
                m_errMsg = "システム異常です。\r\nアプリを終了し、パソコンを再起動してください。";
                return false;
            }

            // Handshake: waits up to 30 one-second rounds for CCommon.m_strAppEndFile to appear,
            // then deletes it. If the delete throws, continue skips the sleep and retries at once,
            // but that round still counts toward the 30.
            bool bExecF = false;
            int nCount = 0;
            // For example, if the file appears during the sixth check, nCount is 5 when the loop
            // breaks, and that value is logged.
            for (; nCount < 30; nCount++)
            {
                if (File.Exists(CCommon.m_strAppEndFile))
                {
                    try
                    {
                        // The flag is set only after the delete succeeds, so a file that cannot be
                        // removed within the 30 rounds is a failure.
                        File.Delete(CCommon.m_strAppEndFile);
                        bExecF = true;
                    }
                    catch
                    {
                        continue;
                    }
                    break;
                }
                // One second per round while the file is absent.
                Thread.Sleep(1000);
            }
            // The logged count is either the number of the round that succeeded or 30 after a
            // timeout.
            CCommon.g_log.Print(0, "  StartProc01 制限処理待ち[{0}]" , nCount.ToString());
            if (!bExecF)
            {
                m_errMsg = string.Format("{0} 用USBメモリ以外のUSBデバイスが接続されている場合は取り外してください。" , CCommon.g_AppName);
                return false;
            }

            CCommon.g_log.Print(0, "  StartProc01 [ファイルへのアクセス待ち]");
            // 使用可能までの待ち時間がかかる
            procMsg = "デバイスの接続待ちです";
            OnPropertyChanged("procMsg");
            // The stick's system folder, for example "E:\wbUSBSys" when the code file is on E.
            string strSysFolder = string.Format("{0}\\wbUSBSys", CCommon.g_codeFile.Substring(0, 2));
            // Polls once a second for up to 20 seconds. The folder check is repeated after the
            // loop, so a timeout is detected there.
            for (nCount = 0; nCount < 20; nCount++)
            {
                if (Directory.Exists(strSysFolder))
                {
                    break;
                }
                Thread.Sleep(1000);
            }
            CCommon.g_log.Print(0, "  StartProc01 接続待ち[{0}]" , nCount.ToString());

            // Set before the folder test, so a failure below still makes ExitProc0 undo the write
            // limit.
            m_bUSBLimit = true;
            if (!Directory.Exists(strSysFolder))
            {
                // Substring(0, 3) shows the root, such as "E:\", in the message.
                m_errMsg = string.Format("ドライブ( {0} )が認識できないため、使用できません。", strSysFolder.Substring(0, 3));
                return false;
            }

            // 書き込みチェック
            CCommon.g_log.Print(0, "  StartProc01 [書き込み確認]");
            // The progress text matches the loop's limit of 60 rounds.
            procMsg = "書き込み確認をしています（最大60秒）";
            OnPropertyChanged("procMsg");
            // Test file placed inside the system folder found above.
            string fileName = string.Format("{0}\\wbUSBSys\\wbCheck.dat", CCommon.g_codeFile.Substring(0, 2));
            for (nCount=0; nCount<60; nCount++)
            {
                try
                {
                    // Creating an empty file proves the stick is writable. A throw here skips to
                    // the one-second sleep and the next round.
                    using (FileStream fs = File.Create(fileName))
                    {
                    }
                    // Waits 200 ms after the create before deleting the file.
                    Thread.Sleep(200);
                    try
                    {
                        // A failed delete is ignored. Only the create decides success.
                        File.Delete(fileName);
                    }
                    catch
                    {
                    }
                    // On success, the loop breaks with nCount below 60.
                    break;
                }
                catch{}
                Thread.Sleep(1000);
            }

            // nCount reaches 60 only when all 60 creates failed.
            if (nCount>=60)
            {
                m_errMsg = "USBメモリへの書き込みができません。";
                return false;
            }
            procMsg = "データ領域を開きます";
            OnPropertyChanged("procMsg");
            // Creates the data-area object from the code file. StartProc02 reads its MountDrive,
            // so StartProc01 must have returned true before StartProc02 is called.
            CCommon.g_CryptFile = new CwbCryptFile(0, CCommon.g_codeFile);
            return true;
        }

        /*----------------------------------------------------
            初期化処理2
            引数
                なし
            戻り値
                なし
            備考
        ----------------------------------------------------*/
        public bool StartProc02()
        {
            // Second start step of the non-1 mode. It hides the drives, tells the pipe which
            // drives are in use, optionally scans the data area, then starts file logging and
            // server checks. m_bInitProc is cleared at the end, so removal handling begins only
            // after all steps succeed.
            CCommon.g_log.Print(0, "  StartProc02 [マウントドライブの確認]");
            CCommon.debugMsg("StartProc02 -0");
            procMsg = "データ領域を確認しています";
            OnPropertyChanged("procMsg");
            // An empty mount drive is treated as a system error.
            if (CCommon.g_CryptFile.MountDrive == "")
            {
                m_errMsg = "システム異常です。\r\nアプリを終了し、パソコンを再起動してください。";
                return false;
            }

            CCommon.debugMsg("StartProc02 -1");
            CCommon.g_log.Print(0, "  StartProc02 [他デバイスの挿入確認]");
            // Refuses to continue if a foreign volume appeared while formatting, as recorded by
            // OnDeviceChange0.
            if (m_bNoOperation)
            {
                m_errMsg = "データ領域作成中に、他のUSBメモリ等を検出しました。";
                OperationLog("データ領域作成中に、他のUSBメモリ等を検出しました");
                return false;
            }

            // Both the code file path and the mount drive are indexed at [0] below, so both must
            // be non-empty here.
            CCommon.debugMsg(string.Format("StartProc02 -2 [{0}][{1}]" , CCommon.g_codeFile , CCommon.g_CryptFile.MountDrive));
            CCommon.g_log.Print(0, "  StartProc02 [ドライブを非表示] [{0}],[{1}]" , CCommon.g_codeFile[0].ToString() , CCommon.g_CryptFile.MountDrive[0].ToString());
            // Calls the wrapper with true, which passes the mount drive and g_iOS to the native
            // routine.
            DispChangeExplorer(true);
            int i;
            // One bit per drive letter, in the same layout as dbcv_unitmask, with A as bit 0.
            uint flagStick = 0;
            uint flagMount = 0;
            // The letter match is case-sensitive against 'A' to 'Z'. For example, code file
            // "E:\..." gives i = 4, so flagStick = 0x10.
            for (i = 0; i < 26; i++)
            {
                if (('A' + i) == CCommon.g_codeFile[0])
                {
                    flagStick = (((UInt32)1) << i);
                    break;
                }
            }
            // For example, mount drive "F:\" gives flagMount = 0x20.
            for (i = 0; i < 26; i++)
            {
                if (('A' + i) == CCommon.g_CryptFile.MountDrive[0])
                {
                    flagMount = (((UInt32)1) << i);
                    break;
                }
            }
            // With the values above, the message is "DRIVE:48". If both drives share a letter, the
            // OR gives a single bit.
            string strDrives = string.Format("DRIVE:{0}", flagStick | flagMount);
            if (!CCommon.SendPipe(strDrives))
            {
                m_errMsg = "システム異常です。\r\nアプリを終了し、パソコンを再起動してください。";
                return false;
            }

            CCommon.debugMsg("StartProc02 -3");
            // ウイルススキャン 
            if (CCommon.m_bAntiVirus2 && CCommon.m_bUSBScan)
            {
                CCommon.g_log.Print(0, "  StartProc02 [ウイルスチェック]");
                procMsg = "USBメモリの検査をしています";
                OnPropertyChanged("procMsg");
                // Touches every file on the mounted data area. This step runs only when both
                // antivirus auto-scan and the host's USBScan setting are on.
                CheckUSBFile(CCommon.g_CryptFile.MountDrive);
            }

            procMsg = "お待ちください";
            OnPropertyChanged("procMsg");

            CCommon.debugMsg("StartProc02 -4");
            CCommon.g_log.Print(0, "  StartProc02 [ログ取得開始][{0}]" , CCommon.g_CryptFile.MountDrive);
            // Watches the root of the mount drive, including subdirectories, so all file activity
            // in the data area goes to the session log.
            _watcher.Path = CCommon.g_CryptFile.MountDrive.Substring(0,3);
            // Events start flowing only from this point. Any earlier file activity is not logged.
            _watcher.EnableRaisingEvents = true;

            CCommon.debugMsg("StartProc02 -5");
            // Server checks start only after all other start-up work has succeeded.
            _Timer1.Start();

            // From here, OnDeviceChange0 treats removal of the stick as a forced exit.
            m_bInitProc = false;
            CCommon.g_log.Print(0, "  StartProc02 ==========");
            return true;

        }


        /*----------------------------------------------------
                初期パラメータを設定
            引数
                なし
            戻り値
                なし
            備考
        ----------------------------------------------------*/
        private void initParam0()
        {
            /*-----------------------------------------
                ログパス取得
            -----------------------------------------*/
            CCommon.m_strLogPath = string.Format("{0}\\Work" , CCommon.g_DataPath);

            /*-----------------------------------------
                ログパス作成
            -----------------------------------------*/
            if (!Directory.Exists(CCommon.m_strLogPath))
            {
                // Local folder for session logs under the data path. It is created if missing.
                Directory.CreateDirectory(CCommon.m_strLogPath);
            }

            /*-----------------------------------------
                作業パス取得
            -----------------------------------------*/
            CCommon.m_strWorkPath = string.Format("{0}\\ZalveBex\\wbWorkSS", Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData));
            // Work folder under the common application data folder, created if missing.
            if (!Directory.Exists(CCommon.m_strWorkPath))
            {
                Directory.CreateDirectory(CCommon.m_strWorkPath);
            }

            /*-----------------------------------------
                共通設定取得
            -----------------------------------------*/
            StringBuilder strWork = new StringBuilder(1024);

            String strENV;
            // Local Setting.ini in the environment folder. It supplies the server name, the share
            // and the floppy option.
            strENV= CCommon.g_EnvPath + @"\Setting.ini";

            // サーバー名
            CCommon.GetPrivateProfileString("Info","ServerName","",strWork,strWork.Capacity,strENV);
            // The same StringBuilder is reused for every read, and each GetPrivateProfileString
            // call overwrites its contents.
            CCommon.m_strServer = strWork.ToString();
            // 共有セレクト
            CCommon.GetPrivateProfileString("Info", "ShareName", "wbWorkSS$", strWork, strWork.Capacity, strENV);
            // Builds a UNC path. For example, ServerName "srv" with no ShareName gives
            // "\\srv\wbWorkSS$".
            CCommon.m_strServerPath = string.Format(@"\\{0}\{1}", CCommon.m_strServer,strWork.ToString());
            // ログパス
            CCommon.m_strServerLogPath = string.Format(@"{0}\Log\{1}",CCommon.m_strServerPath, CCommon.g_strHost);
            // フロッピー取り出し禁止
            CCommon.GetPrivateProfileString("Limit", "NoRejectFD", "0", strWork, strWork.Capacity, strENV);
            // Only the exact text "1" counts as true, and any other value means false.
            CCommon.m_bNoRejectFD = (strWork.ToString() == "1") ? true : false;

            // The per-host server log folder, for example "\\srv\wbWorkSS$\Log\PC01". If creating
            // it fails, the error is ignored, and the later copy in ExitProc0 fails and is logged.
            if (!Directory.Exists(CCommon.m_strServerLogPath))
            {
                try
                {
                    Directory.CreateDirectory(CCommon.m_strServerLogPath);
                }
                catch{}
            }

            // Server-side Setting3.ini, with one section per host name.
            strENV = CCommon.m_strServerPath +@"\Env\Setting3.ini";
            // マシンの USBBスキャン
            CCommon.GetPrivateProfileString(CCommon.g_strHost, "USBScan", "0", strWork, strWork.Capacity, strENV);
            // Enables the data-area scan in StartProc02, but only together with antivirus
            // auto-scan.
            CCommon.m_bUSBScan = (strWork.ToString() == "1") ? true : false;

            // USB除外ファイル
            strENV = CCommon.m_strServerPath + @"\Env\Setting4.ini";
            // Reads file-1, file-2 and so on from Setting4.ini and stops at the first empty value.
            // For example, with file-1 and file-3 set but no file-2, only file-1 is added. Entries
            // are appended, so a second call would add duplicates.
            for (int i = 1; i <= 20; i++)
            {
                String strKey = string.Format("file-{0}", i);
                CCommon.GetPrivateProfileString("exception", strKey, "", strWork, strWork.Capacity, strENV);
                string strValue = strWork.ToString();
                if (strValue == "")
                {
                    break;
                }
                CCommon.m_strExpList.Add(strValue);
            }

            /*-----------------------------------------
                終了通知用リモートファイル設定
            -----------------------------------------*/
            CCommon.m_strAppEndFile= string.Format(@"{0}\{1}",CCommon.g_DataPath , "exec.dat");

            /*-----------------------------------------
                ユーザー取得
            -----------------------------------------*/
            CCommon.m_strUserName = LoadUserName();

            /*-----------------------------------------
                ログファイル名を設定
            -----------------------------------------*/
            DateTime t = DateTime.Now;
            // Session log name from the start minute, so two sessions started in the same minute
            // write to the same file. StreamWriter opens it in append mode.
            string str = t.ToString("yyyyMMddHHmm");
            // Setting this field enables OperationLog, FileLog and ProcLog. While it is empty,
            // they return without writing.
            CCommon.m_strLogFile= string.Format(@"{0}\V{1}.dat", CCommon.m_strLogPath, str);

            /*-----------------------------------------
                ログ取得(ファイルアクセス)
            -----------------------------------------*/
            string strDev = CCommon.g_strUSBKeyID + "\t" + CCommon.m_strUserName;
            // Writes the first session line, B1 with host, user, key id and USB user name. It must
            // follow the log file name set just above.
            ProcLog(0, strDev);

            /*-----------------------------------------
                デバック表示
            -----------------------------------------*/
            CCommon.g_log.Print(0, "====================================================");
            CCommon.g_log.Print(0, "  App Path   =[{0}]", CCommon.g_AppPath);
            CCommon.g_log.Print(0, "  Data Path  =[{0}]", CCommon.g_DataPath);
            CCommon.g_log.Print(0, "  Env Path   =[{0}]", CCommon.g_EnvPath);
            CCommon.g_log.Print(0, "  Server     =[{0}]", CCommon.m_strServer);
            CCommon.g_log.Print(0, "  ServerPath =[{0}]", CCommon.m_strServerPath);
            CCommon.g_log.Print(0, "  LogPath    =[{0}]", CCommon.m_strServerLogPath);
            CCommon.g_log.Print(0, "  LogFile    =[{0}]", CCommon.m_strLogFile);
            CCommon.g_log.Print(0, "  Host       =[{0}]", CCommon.g_strHost);
            CCommon.g_log.Print(0, "  User       =[{0}]", CCommon.g_strUser);
            CCommon.g_log.Print(0, "  codeFile   =[{0}]", CCommon.g_codeFile);
            // The key id is printed at level 5, while all other lines here use level 0.
            CCommon.g_log.Print(5, "  USB        =[{0}]", CCommon.g_strUSBKeyID);
            CCommon.g_log.Print(0, "  USB User   =[{0}]", CCommon.m_strUserName);
            CCommon.g_log.Print(0, "====================================================");
        }
        #endregion

        #region クライアントサーバーモード共通
        /*----------------------------------------------------
            データ領域のドライブ確認
            引数
                なし
            戻り値
                なし
            備考
        ----------------------------------------------------*/
        private string LoadUserName()
        {
            // Reads the user name stored on the stick through the native GetUSBUser. It returns ""
            // when the file is missing, the native call returns false or the call throws.
            string strUSBFile;

            // For example, "E:\wbUSBSys\eee.dat" when the code file is on E.
            strUSBFile = string.Format(@"{0}\wbUSBSys\eee.dat" , CCommon.g_codeFile.Substring(0,2));
            if (!File.Exists(strUSBFile))
            {
                return "";
            }

            StringBuilder strUserName = new StringBuilder(1024);
            try
            {
                // The buffer capacity is passed so the native side knows the space available.
                if (GetUSBUser(strUSBFile , strUserName , strUserName.Capacity))
                {
                    return strUserName.ToString();
                }
            }
            catch
            {
                // DLLのバージョンが古い
                MessageBox.Show("LoadUserName", "DLL");
            }
            return "";
        }

        /*----------------------------------------------------
            クライアント起動条件チェック
            引数
                なし
            戻り値
                なし
            備考
        ----------------------------------------------------*/
        private bool CheckRunClient()
        {
            // Decides whether this host may run the client, from the server's Setting4.ini and
            // Setting3.ini. It checks the antivirus flags against the host's requirements. Each
            // refusal writes m_errMsg and an operation log line, and as a side effect it sets
            // CCommon.m_bAllowMenteMenu.
            StringBuilder   strWork = new StringBuilder(1024);
            String strENV;
            string strMente;            // Mente条件
            string strAllowMente;       // 間接許可

            /*-----------------------------------------
                間接指定
            -----------------------------------------*/
            strENV= CCommon.m_strServerPath + @"\Env\Setting4.ini";
            // Global AllowMente from Setting4.ini, normalised to "1" or "0".
            CCommon.GetPrivateProfileString("Info", "AllowMente", "0", strWork, strWork.Capacity, strENV);
            strMente = strWork.ToString();
            // Becomes the default for the per-host value. For example, global 1 with no host entry
            // allows it, and a host entry of 0 overrides that.
            strAllowMente = (strMente=="1")? "1" : "0";

            // All remaining keys are read from the section named after this host.
            strENV = CCommon.m_strServerPath + @"\Env\Setting3.ini";

            /*-----------------------------------------
                間接設定 Ver2.2.0.0
            -----------------------------------------*/
            CCommon.GetPrivateProfileString(CCommon.g_strHost, "Start", "", strWork, strWork.Capacity, strENV);
            // A host with Start=1 is refused before anything else is checked.
            if (strWork.ToString()=="1")
            {
                m_errMsg = "クライアント機能の使用が禁止されています。\r\n\r\n管理者に相談してください。";
                OperationLog("使用を禁止されています");
                return false;
            }
            CCommon.GetPrivateProfileString(CCommon.g_strHost, "AllowMente", strAllowMente, strWork, strWork.Capacity, strENV);
            // Read after the Start check, so a refused host never sets this flag.
            CCommon.m_bAllowMenteMenu = (strWork.ToString()=="1") ? true:false;

            /*-----------------------------------------
                ウイルス対策有無
            -----------------------------------------*/
            CCommon.GetPrivateProfileString(CCommon.g_strHost, "AntiVirus1", "0", strWork, strWork.Capacity, strENV);
            // The AntiVirus1 requirement fails only when it is set to "1" and no antivirus was
            // reported.
            if (strWork.ToString()=="1"&&!CCommon.m_bAntiVirus1)
            {
                m_errMsg = "ウイルス対策ソフトが必要です。";
                OperationLog("ウイルス対策ソフトがありません");
                return false;
            }
            /*-----------------------------------------
                ウイルス対策自動スキャン
            -----------------------------------------*/
            if (CCommon.m_bAntiVirus1)
            {
                // Checked only when antivirus is present, so a host without antivirus and with
                // AntiVirus1 not required passes even if AntiVirus2 is required.
                CCommon.GetPrivateProfileString(CCommon.g_strHost, "AntiVirus2", "0", strWork, strWork.Capacity, strENV);
                if (strWork.ToString()=="1" && !CCommon.m_bAntiVirus2)
                {
                    m_errMsg = "ウイルス対策ソフトの自動スキャンを有効にしてください。";
                    OperationLog("自動スキャンを有効にしてください");
                    return false;
                }
            }
            /*-----------------------------------------
                ウイルス対策ファイル［壱〕
            -----------------------------------------*/
            if (CCommon.m_bAntiVirus1)
            {
                // The definition-file requirement is compared with the third flag from
                // GetAntiVirusInfo in the same way.
                CCommon.GetPrivateProfileString(CCommon.g_strHost, "AntiVirus3", "0", strWork, strWork.Capacity, strENV);
                if (strWork.ToString()=="1" && !CCommon.m_bAntiVirus3)
                {
                    m_errMsg = "ウイルス対策ソフトの定義ファイルを更新してください。";
                    OperationLog("ウイルス定義ファイルを更新してください");
                    return false;
                }
            }
            // True when no requirement failed.
            return true;
        }

        /*----------------------------------------------------
                USBシステムチェック[暗号化前]
            引数
                なし
            戻り値
                bool
            備考
        ----------------------------------------------------*/
        private bool CheckUSBSystem01()
        {
            string strFile;

            // Each line of ggg.dat is "name,length", and every listed file under wbUSBSys must
            // have exactly that size in bytes. Lines without exactly one comma are skipped, and
            // all lines are checked even after a mismatch. A non-numeric length or a listed file
            // that does not exist counts as a mismatch.
            strFile = string.Format(@"{0}\wbUSBSys\ggg.dat" , CCommon.g_codeFile.Substring(0,3));
            // A missing ggg.dat fails the check and writes an operation log line.
            if (!System.IO.File.Exists(strFile))
            {
                OperationLog("USBメモリ内のシステムに異常があります");
                return false;
            }

            /*-----------------------------------------
                ファイル(ggg.dat)の読込
            -----------------------------------------*/
            bool    sta = true;
            // The manifest is decoded as Shift_JIS, so its file names are read in that encoding.
            using (StreamReader sr = new StreamReader(strFile, Encoding.GetEncoding("Shift_Jis")))
            {
                string strData;

                // Peek returns -1 at end of file, so every line is read.
                while (sr.Peek() > -1)
                {
                    strData = sr.ReadLine();
                    // For example, "wbCrypt.exe,123456" gives two tokens, while "a,b,c" gives
                    // three and is skipped.
                    string[] token = strData.Split(',');
                    if (token.Length==2)
                    {
                        long    len;
                        // Each listed name is relative to the stick's wbUSBSys folder.
                        string strFName = string.Format(@"{0}\{1}\{2}" , CCommon.g_codeFile.Substring(0,3) , "wbUSBSys" , token[0]);
                        FileInfo info   = new System.IO.FileInfo(strFName);
                        // A listed file that is 1 byte off from its recorded length also fails.
                        if (!Int64.TryParse(token[1], out len) || !info.Exists || info.Length!=len)
                        {
                            sta = false;
                        }
                    }
                }
            }
            // One log line is written for the whole check, however many lines failed.
            if (!sta)
            {
                OperationLog("USBメモリ内のシステムに異常があります");
            }
            return sta;
        }

        /*----------------------------------------------------
                USBシステムチェック2
            引数
                なし
            戻り値
                なし
            備考
        ----------------------------------------------------*/
        private bool CheckUSBSystem02()
        {
            string path;
            string[] strWork;

            // The stick's root, for example "E:\".
            path = CCommon.g_codeFile.Substring(0, 3);

            // フォルダ
            strWork = Directory.GetDirectories(path);
            // Only the top level is inspected. Subfolders of an allowed folder are not examined.
            foreach (string fname in strWork)
            {
                string strFname;
                strFname = Path.GetFileName(fname);

                // Names are compared whole and ignoring case, so "WBUSBSYS" is also accepted.
                if (string.Compare(strFname , "wbUSBSys" , true )==0)        continue;
                if (string.Compare(strFname , "System Volume Information" , true )==0)        continue;
                // 除外リスト
                bool bFilter= false;
                // The exception list from Setting4.ini. Its entries are matched against folder
                // names here and file names below.
                foreach(var check in CCommon.m_strExpList)
                {
                    if (string.Compare(strFname , check, true )==0)
                    {
                        bFilter= true;
                        break;
                    }
                }
                // The first folder not allowed stops the check and logs the folder's name.
                if (!bFilter)
                {
                    CCommon.g_log.Print(0, "* USB内に不要なフォルダ:[{0}]", strFname);
                    return false;
                }
            }

            // ファイル
            strWork = Directory.GetFiles(path);
            // Root files are checked the same way, against their own built-in names.
            foreach (string fname in strWork)
            {
                string strFname;

                strFname = Path.GetFileName(fname);

                // wbUSBSys.exe and wbUSBData are the only files accepted on the root without being
                // on the exception list.
                if (string.Compare(strFname , "wbUSBSys.exe" , true )==0)        continue;
                if (string.Compare(strFname , "wbUSBData" , true )==0)            continue;
                // 除外リスト
                bool bFilter= false;
                foreach(var check in CCommon.m_strExpList)
                {
                    if (string.Compare(strFname , check , true )==0)
                    {
                        bFilter= true;
                        break;
                    }
                }
                // For example, an "Autorun.inf" on the root fails here unless it is on the
                // exception list.
                if (!bFilter)
                {
                    CCommon.g_log.Print(0, "* USB内に不要なファイル:[{0}]", strFname);
                    return false;
                }
            }
            return true;
        }

        /*----------------------------------------------------
            USBデバイスのアンマウント処理
            引数
                なし
            戻り値
                なし
            備考
        ----------------------------------------------------*/
        private bool RejectAllUSB()
        {
            // Wrapper that turns a missing export into a message box and a false result.
            try
            {
                // Passes the current key id and the floppy option read in initParam0.
                return RejectAllUSB(CCommon.g_strUSBKeyID, CCommon.m_bNoRejectFD);
            }
            catch
            {
                // DLLのバージョンが古い
                MessageBox.Show("RejectAllUSB", "DLL");
            }
            return false;
        }

        /*----------------------------------------------------
            ドライブ表示切替処理
            引数
                なし
            戻り値
                なし
            備考
        ----------------------------------------------------*/
        private void DispChangeExplorer(bool Mount)
        {
            // Skips the native call when no data area is mounted. ExitProc0 therefore calls it
            // before clearing g_CryptFile.
            if (CCommon.g_CryptFile == null)
            {
                return;
            }
            if (CCommon.g_CryptFile.MountDrive == "")
            {
                return;
            }

            try
            {
                // The Mount flag is passed through unchanged: true while starting, false while
                // exiting.
                DispChangeExplorer(CCommon.g_CryptFile.MountDrive, Mount, CCommon.g_iOS);
            }
            catch
            {
                // DLLのバージョンが古い
                MessageBox.Show("DispChangeExplorer", "DLL");
            }
        }

        /*----------------------------------------------------
            レジストリ 表示切替処理
            引数
                なし
            戻り値
                なし
            備考
        ----------------------------------------------------*/
        private void RegChengeMessage()
        {
            try
            {
                // Passes g_iOS to the native routine. The result, if any, is not checked.
                RegChengeMessage(CCommon.g_iOS);
            }
            catch
            {
                // DLLのバージョンが古い
                MessageBox.Show("RegChengeMessage", "DLL");
            }
        }
        #endregion

        #region ログ
        /// <summary>
        /// Writes a "time, D, message" line to the session log, opening and closing the file each
        /// time so the line is on disk at once.
        /// </summary>
        private void OperationLog(string Msg)
        {
            DateTime datetime = DateTime.Now;
            string strTime;
            string strLine;

            // Nothing is written before initParam0 has set the log file name.
            if (CCommon.m_strLogFile == "")
            {
                return;
            }

            strTime = datetime.ToString("yyyy/MM/dd HH:mm:ss");
            strLine = strTime + "\t" + "D" + "\t" + Msg;

            // Opened in append mode with Shift_JIS encoding, like the other two log writers.
            using (StreamWriter writer = new StreamWriter(CCommon.m_strLogFile, true, Encoding.GetEncoding("Shift_JIS")))
            {
                writer.WriteLine(strLine);
            }
        }
        /// <summary>
        /// Writes a "time, C, mode, path" line, with mode 1 to 5 coming from the watcher handlers.
        /// </summary>
        private void FileLog(int mode, string data)
        {
            DateTime datetime = DateTime.Now;
            string strTime;
            string strLine;

            // Watcher events that arrive before the log name is set are dropped.
            if (CCommon.m_strLogFile == "")
            {
                return;
            }

            strTime = datetime.ToString("yyyy/MM/dd HH:mm:ss");
            strLine = string.Format("{0}\tC\t{1}\t{2}", strTime, mode.ToString(), data);

            using (StreamWriter writer = new StreamWriter(CCommon.m_strLogFile, true , Encoding.GetEncoding("Shift_JIS")))
            {
                writer.WriteLine(strLine);
            }
        }
        /*----------------------------------------------------
                プロセスログ
            引数
                mode : int
                Msg : string
            備考
        ----------------------------------------------------*/
        private void ProcLog(int mode, string Msg = "")
        {
            // Writes session start and end lines: mode 0 gives B1 with host, user and the message,
            // and any other mode gives a bare B2.
            DateTime datetime = DateTime.Now;
            string strTime;
            string strLine;

            // Skipped, like the other writers, when no log file is set.
            if (CCommon.m_strLogFile == "")
            {
                return;
            }

            strTime = datetime.ToString("yyyy/MM/dd HH:mm:ss");
            if (mode == 0)
            {
                // Used once, from initParam0, with the message holding the key id and the USB user
                // name.
                strLine = strTime + "\t" + "B1" + "\t" + CCommon.g_strHost + "\t" + CCommon.g_strUser + "\t" + Msg;
            }
            else
            {
                // Written by ExitProc0 before the log is copied to the server, so the copy
                // includes it.
                strLine = strTime + "\t" + "B2";
            }

            using (StreamWriter writer = new StreamWriter(CCommon.m_strLogFile, true , Encoding.GetEncoding("Shift_JIS")))
            {
                writer.WriteLine(strLine);
            }
        }
        #endregion

        #region クラアントモード処理2
        /*----------------------------------------------------
            終了処理 Client
            引数
                なし
            戻り値
                なし
            備考
        ----------------------------------------------------*/
        private void ExitProc0()
        {
            // Exit flow for the non-1 mode. Its steps run in a fixed order: stop monitoring,
            // unmount the data area, eject USB devices, restore the write limit, send the log,
            // wait on the end file, then report the ejection result. Ejection comes after unmount,
            // and the log is sent after the B2 line.
            CCommon.debugMsg("ExitProc0 -1");
            // Set back to true so that the ejection below does not make OnDeviceChange0 force a
            // second exit.
            m_bInitProc = true;

            procMsg = "終了しています";
            OnPropertyChanged("procMsg");
            // The connection error is only logged here. Its effect is the skipped log transfer
            // below.
            if (m_bConnectErr)
            {
                CCommon.g_log.Print(0, "  ExitProc0:サーバー接続エラー");
            }

            // エクスプローラを閉じる
            CCommon.debugMsg("ExitProc0 -2");
            CCommon.g_log.Print(0, "  ExitProc0 [エクスプローラ終了]");
            // Explorer windows are closed before the stick is ejected.
            CloseExplorerWindow(100);

            // USBメモリの取り出し
            string strBaseDir = CCommon.g_codeFile.Substring(0, 3);
            // If the stick's root is gone, the stick was already removed, so ejection and the
            // closing ejection dialog are skipped.
            if (!Directory.Exists(strBaseDir))
            {
                m_bUSBReject = false;
                CCommon.g_log.Print(0, "- ExitProc0:USBメモリがぬかれた");
            }
            CCommon.debugMsg("ExitProc0 -3");

            // B2 marks the end of the session in the log before the log is sent.
            ProcLog(1); // ログオフ            

            // ファイルへのアクセス終了
            CCommon.debugMsg("ExitProc0 -4");
            // The server check is stopped so it cannot close the window again during shutdown.
            _Timer1.Stop();

            CCommon.debugMsg("ExitProc0 -5");
            CCommon.g_log.Print(0, "  ExitProc0 [ログの停止]");
            // File logging stops before the data area is unmounted, so unmount activity is not
            // logged.
            _watcher.EnableRaisingEvents = false;

            CCommon.debugMsg("ExitProc0 -6");
            // Called while g_CryptFile is still set, because the wrapper does nothing once it is
            // null.
            DispChangeExplorer(false);

            // マウント （エクスプローラの有無）に影響
            CCommon.debugMsg("ExitProc0 -7");
            if (CCommon.g_CryptFile != null)
            {
                CCommon.debugMsg("ExitProc0 -7-1");
                try
                {
                    // Adds Hidden and System to the code file's existing attributes. Errors go
                    // only to the debug output and do not stop the unmount.
                    FileAttributes attributes = File.GetAttributes(CCommon.g_codeFile);

                    attributes |= FileAttributes.Hidden;
                    attributes |= FileAttributes.System;

                    File.SetAttributes(CCommon.g_codeFile, attributes);

                }
                catch (Exception e)
                {
                    CCommon.debugMsg(e.Message);
                }
                CCommon.debugMsg("ExitProc0 -7-2");
                CCommon.g_log.Print(0, "  ExitProc0 [データ領域開放]");
                // Releases the data area, then clears the reference so later calls treat it as
                // unmounted.
                CCommon.g_CryptFile.Unmount();
                CCommon.g_CryptFile = null;
            }

            // USBメモリの取り出し
            CCommon.debugMsg("ExitProc0 -8");
            // Stays false when ejection is skipped. The result is used again in the final check
            // below.
            bool bRejectUSB = false;
            if (m_bUSBReject)
            {
                CCommon.g_log.Print(0, "  ExitProc0 [USBメモリの取り出し]");
                procMsg = "USBメモリの取り出し";
                OnPropertyChanged("procMsg");
                // The key id is cleared before this RejectAllUSB call, so it receives a different
                // argument than the call in StartProc01.
                CCommon.g_strUSBKeyID = "";
                // Explorer windows are closed again just before ejecting.
                CloseExplorerWindow(100);
                bRejectUSB = RejectAllUSB();
            }

            CCommon.debugMsg("ExitProc0 -9");
            // Restores the write limit only if StartProc01 had lifted it.
            if (m_bUSBLimit && !m_bLogOff)
            {
                CCommon.g_log.Print(0, "  ExitProc0 [USB書き込み制限]");
                procMsg = "制限の変更";
                OnPropertyChanged("procMsg");
                CCommon.SendPipe("USBv2:NG;");
            }

            CCommon.debugMsg("ExitProc0 -10");
            procMsg = "ログの転送";
            OnPropertyChanged("procMsg");
            // The log is sent only when the server was reachable and m_bLogOff is false.
            if (!m_bLogOff && !m_bConnectErr)
            {
                CCommon.g_log.Print(0, "  ExitProc0 [ログの転送]");
                // ログ送信用ファイル名取得
                string strFile;
                strFile = Path.GetFileName(CCommon.m_strLogFile);

                // ログ転送
                string strSource;
                string strTarget;

                strSource = CCommon.m_strLogFile;
                // Target is the per-host server log folder, with the same file name.
                strTarget = string.Format("{0}\\{1}" , CCommon.m_strServerLogPath , strFile);
                try
                {
                    // File.Copy does not overwrite. If the target exists, the exception is logged
                    // and the local log is kept.
                    File.Copy(strSource, strTarget);
                    // Replace changes every ".dat" in the full target path to form the name of the
                    // marker file.
                    strTarget = strTarget.Replace(".dat", ".inf");
                    // The empty .inf file is created only after the copy succeeded, and its handle
                    // is closed at once.
                    File.Create(strTarget).Close();
                    // The local log is deleted only after both the copy and the marker succeeded.
                    File.Delete(strSource);
                }
                catch (Exception e)
                {
                    CCommon.g_log.Print(0, "- ExitProc0:{0}", e.Message);
                }
            }

            // リモートロックファイル削除
            CCommon.debugMsg("ExitProc0 -11");
            // Same end-file handshake as in StartProc01, up to 30 rounds. Here a timeout is only
            // logged.
            if (m_bUSBLimit && !m_bLogOff)
            {
                CCommon.g_log.Print(0, "  ExitProc0 [制限処理待ち]");
                int nCount = 0;
                for (; nCount < 30; nCount++)
                {
                    if (File.Exists(CCommon.m_strAppEndFile))
                    {
                        try
                        {
                            File.Delete(CCommon.m_strAppEndFile);
                        }
                        catch
                        {
                            continue;
                        }
                        break;
                    }
                    Thread.Sleep(1000);
                }
                // The wait result is logged whether it succeeded or timed out.
                CCommon.g_log.Print(0, "  ExitProc0 制限処理待ち[{0}]" , nCount.ToString());
            }

            CCommon.debugMsg("ExitProc0 -12");
            if (!m_bLogOff)
            {
                CCommon.g_log.Print(0, "  ExitProc0 [レジストリ変更]");
                // Skipped when m_bLogOff is true, like the other server-side steps.
                RegChengeMessage();
            }

            CCommon.debugMsg("ExitProc0 -13");
            procMsg = "USBメモリを取り出し";
            OnPropertyChanged("procMsg");
            // Decides the closing message. Ejection counts as done if the first eject succeeded or
            // the stick's root has vanished. Otherwise it retries RejectAllUSB once, together with
            // another RegChengeMessage call.
            if (m_bUSBReject)
            {
                bool bLastCheck = false;

                // The first eject already reported success.
                if (bRejectUSB)
                {
                    CCommon.g_log.Print(0, "  ExitProc0:取り出し完了");
                    bLastCheck = true;
                }
                else 
                if (!Directory.Exists(strBaseDir))
                {
                    bLastCheck = true;
                }
                else
                {
                    CCommon.g_log.Print(0, "- ExitProc0:再度取り出し");
                    // A single retry, and its result is final.
                    bRejectUSB = RejectAllUSB();
                    RegChengeMessage();
                    if (bRejectUSB)
                    {
                        CCommon.g_log.Print(0, "  ExitProc0:取り出し完了");
                        bLastCheck = true;
                    }
                    else
                    {
                        CCommon.g_log.Print(0, "- ExitProc0:取り出しできません");
                    }
                }

                string msg;
                // The message is chosen by bLastCheck, and procMsg is then set to the thank-you
                // text either way.
                if (bLastCheck)
                {
                    msg = "USBメモリの取り出し完了です。\n　(USBメモリを抜いてください)";
                }
                else
                {
                    msg = "USBメモリが取り出せません。\r\n「ハードウェアの安全な取り出し」より取り出してください。";
                }
                procMsg = "ご利用ありがとうございました。";
                OnPropertyChanged("procMsg");

                // Shown only when ejection was attempted, that is when the stick was still present
                // at the start of the exit flow.
                CCommon.wbMessageBox(this, msg, CCommon.g_AppName, MessageBoxButton.OK);
            }
        }

        /*----------------------------------------------------
            デバイス変更処理Orignal
            引数
                Flg : UInt32
            戻り値
                なし
            備考
        ----------------------------------------------------*/
        private void OnDeviceChange1(uint Flg)
        {
            // Removal handler for mode 1. Unlike OnDeviceChange0, it does not check m_bInitProc,
            // so losing the stick at any time forces an exit.
            CCommon.g_log.Print(0, "  OnDeviceChange1({0})", Flg.ToString());

            // Same bit walk as OnDeviceChange0: bit 0 is A, and the comparison uses the first two
            // characters, ignoring case.
            uint flag = Flg;
            bool bErr = false;              // デバイスの強制抜き取り

            for (int pos = 0; pos < 26; pos++)
            {
                if ((flag & 1) == 1)
                {
                    string strDrive = string.Format("{0}:", (char)(pos + 0x41));
                    if (string.Compare(strDrive, 0, CCommon.g_codeFile, 0, 2, true) == 0)
                    {
                        bErr = true;
                    }
                }
                flag >>= 1;
            }
            // Only removal of the stick's drive ends the session.
            if (bErr)
            {
                CCommon.g_log.Print(0, "> デバイス強制抜き取り 強制終了します");
                m_ExitMsg = "デバイスに関する異常を検知しましたので、終了しました。";
                // m_ExitMsg is set first, so Window_Closing shows the device message after
                // ExitProc1.
                ForceExit();
                return;
            }
            // Removal of any other volume is only written to the debug log.
            CCommon.g_log.Print(0, "> デバイス抜き取り");
        }
        #endregion

        #region クラアントモード処理
        /*----------------------------------------------------
            初期パラメータ設定関数
            引数
                なし
            戻り値
                なし
            備考
        ----------------------------------------------------*/
        public void initParam1()
        {
            /*-----------------------------------------
                ドライブ
            -----------------------------------------*/
            CCommon.m_strTmpPath = Path.GetTempPath();
            /*-----------------------------------------
                自ドライブのグループ名取得
            -----------------------------------------*/
            StringBuilder strWork = new StringBuilder(1024);

            /*-----------------------------------------
                Restrict.ini
            -----------------------------------------*/
            // ユーザー名取得
            CCommon.GetPrivateProfileString("Info","Name", "", strWork, strWork.Capacity, CCommon.g_paramFile);
            // User name from the parameter file's Info section. An empty result stays empty.
            CCommon.m_strUserName = strWork.ToString();

            // 制限
            CCommon.GetPrivateProfileString("Info","Restrict", "", strWork, strWork.Capacity, CCommon.g_paramFile);
            // Flag string read by character position elsewhere: index 0 by StartProc12 for the
            // network limit, and indexes 2 and 4 by the window checks.
            CCommon.m_strRestrict = strWork.ToString();

            // 特定の共有フォルダにアクセスを禁止する
            for (int i = 0; i < 1000; i++)
            {
                // Keys are numbered Disallow000, Disallow001, and so on. Reading stops at the
                // first empty value, so a gap after Disallow001 hides Disallow003 and later keys.
                string strKey = string.Format("Disallow{0:000}", i);
                CCommon.GetPrivateProfileString("Info", strKey, "", strWork, strWork.Capacity, CCommon.g_paramFile);
                string strValue = strWork.ToString();
                if (strValue == "")
                {
                    break;
                }
                // Lists are appended without being cleared first, and AccessRestricted writes them
                // back under the same key names.
                CCommon.m_strDisallowRun.Add(strValue);
            }
            // 実行を制限するプロセス
            for (int i = 0; i < 1000; i++)
            {
                // Same numbered reading with the Restrict prefix.
                string strKey = string.Format("Restrict{0:000}", i);
                CCommon.GetPrivateProfileString("Info", strKey, "", strWork, strWork.Capacity, CCommon.g_paramFile);
                string strValue = strWork.ToString();
                if (strValue == "")
                {
                    break;
                }
                CCommon.m_strRestrictRun.Add(strValue);
            }

            // 実行を許可するURL
            for (int i = 0; i < 1000; i++)
            {
                // Same numbered reading for the allowed URL prefixes used by CheckURL and Network.
                string strKey = string.Format("AllowURL{0:000}", i);
                CCommon.GetPrivateProfileString("Info", strKey, "", strWork, strWork.Capacity, CCommon.g_paramFile);
                string strValue = strWork.ToString();
                if (strValue == "")
                {
                    break;
                }
                CCommon.m_strAllowURL.Add(strValue);
            }
            // The three built-in prefixes are added only when a list exists. An empty list leaves
            // CheckIE doing nothing.
            if (CCommon.m_strAllowURL.Count > 0)
            {
                // These let internal pages, resource pages and local file locations pass the
                // prefix test in CheckURL.
                CCommon.m_strAllowURL.Add("about:");
                CCommon.m_strAllowURL.Add("res://");
                CCommon.m_strAllowURL.Add("file://");
            }

            // The parameter dump goes to the debug log only.
            CCommon.g_log.Print(0, "====================================================");
            CCommon.g_log.Print(0, "  App Path   =[{0}]", CCommon.g_AppPath);
            CCommon.g_log.Print(0, "  Data Path  =[{0}]", CCommon.g_DataPath);
            CCommon.g_log.Print(0, "  Temp Path  =[{0}]", CCommon.m_strTmpPath);
            CCommon.g_log.Print(0, "  Param      =[{0}]", CCommon.g_paramFile);
            CCommon.g_log.Print(0, "  Name       =[{0}]", CCommon.m_strUserName);
            CCommon.g_log.Print(0, "  制限       =[{0}]", CCommon.m_strRestrict);
            CCommon.g_log.Print(0, "---- DisallowRun ----");
            foreach (var value in CCommon.m_strDisallowRun)
            {
                CCommon.g_log.Print(0, "      [{0}]", value);
            }
            CCommon.g_log.Print(0, "---- RestrictRun ----");
            foreach (var value in CCommon.m_strRestrictRun)
            {
                CCommon.g_log.Print(0, "      [{0}]", value);
            }
            CCommon.g_log.Print(0, "---- AllowURL ----");
            foreach (var value in CCommon.m_strAllowURL)
            {
                CCommon.g_log.Print(0, "      [{0}]", value);
            }
            CCommon.g_log.Print(0, "====================================================");
        }



        /*----------------------------------------------------
                    初期化時の処理
            引数
                なし
            戻り値
                bool true : 初期化完了
                       false : エラー、アプリ終了
            備考
                侵入検知後に呼ばれる
        ----------------------------------------------------*/
        public bool StartProc11()
        {
            // First start step of mode 1: checks the modules, closes shell windows for the OS
            // found, hides the desktop and creates the data-area object. Only StartCheck1 and
            // CheckUSBSystem can fail it, and StartProc12 must follow.
            CCommon.g_log.Print(0, "  StartProc11 [初期化]");
            CCommon.debugMsg("StartProc11 -1");
            procMsg = "初期化しています";
            OnPropertyChanged("procMsg");

            /*-----------------------------------------
                パラメータを設定する
            -----------------------------------------*/
            initParam();

            /*-----------------------------------------
                モジュールの確認
            -----------------------------------------*/
            CCommon.g_log.Print(0, "  StartProc11 [モジュール確認]");
            // StartCheck1 shows its own message box and leaves m_errMsg unchanged.
            if (!StartCheck1())
            {
                return false;
            }

            /*-----------------------------------------
                USBシステムを確認
            -----------------------------------------*/
            CCommon.g_log.Print(0, "  StartProc11 [USBシステム確認]");
            CCommon.debugMsg("StartProc11 -3");
            // CheckUSBSystem returns true, so this branch is not taken.
            if (!CheckUSBSystem())
            {
                m_errMsg = string.Format("USBメモリ内のシステムに異常があります。\r\n管理機能で「USBメモリの初期化」をしてください。");
                return false;
            }

            /*-----------------------------------------
                エクスプローラを閉じる
            -----------------------------------------*/
            CCommon.g_log.Print(0, "  StartProc11 [エクスプローラを閉じる]");
            // The first pass over Explorer windows, before the other shell windows are closed.
            CloseExplorerWindow(100);

            /*-----------------------------------------
                デスクトップ処理
            -----------------------------------------*/
            CCommon.g_log.Print(0, "  StartProc11 [デスクトップアイコンを消す]");
            CCommon.debugMsg("StartProc11 -4");
            // Hides the desktop icon view and closes BaseBar toolbars.
            DesktopLock(true);

            /*-----------------------------------------
                App 閉じる
            -----------------------------------------*/
            CCommon.g_log.Print(0, "  StartProc11 [App 閉じる]");
            CCommon.debugMsg("StartProc11 -5");
            // Only on g_iOS 3. With false, it closes just the foreground app window.
            if (CCommon.g_iOS == 3)
            {
                CloseAppWindow(false);
            }

            /*-----------------------------------------
                ユニバーサル OS 閉じる
            -----------------------------------------*/
            CCommon.g_log.Print(0, "  StartProc11 [Universal App]");
            CCommon.debugMsg("StartProc11 -6");
            // Only on g_iOS 4.
            if (CCommon.g_iOS==4)
            {
                CloseUniversalWindow();
            }

            /*-----------------------------------------
                ガジェット/サイドバー
            -----------------------------------------*/
            CCommon.g_log.Print(0, "  StartProc11 [ガジェット/サイドバー]");
            CCommon.debugMsg("StartProc11 -7");
            // Runs for g_iOS below 3, which includes -1 for an unrecognised OS.
            if (CCommon.g_iOS < 3)
            {
                CloseGadgets();
            }

            /*-----------------------------------------
                エクスプローラを閉じる
            -----------------------------------------*/
            CCommon.g_log.Print(0, "  StartProc11 [エクスプローラを閉じる]");
            // A second pass, for Explorer windows opened since the first one.
            CloseExplorerWindow(100);

            /*-----------------------------------------
                マウント
            -----------------------------------------*/
            CCommon.g_log.Print(0, "  StartProc11 [マウント処理]");
            CCommon.debugMsg("StartProc11 -8");
            procMsg = "データ領域を開きます";
            OnPropertyChanged("procMsg");
            // Creates the data-area object. StartProc12 requires its MountDrive to be non-empty.
            CCommon.g_CryptFile = new CwbCryptFile(0, CCommon.g_codeFile);

            // The method returns true even if CloseAppWindow or CloseUniversalWindow found nothing
            // to close.
            return true;
        }

        /*----------------------------------------------------
                    初期化時の処理 2
            引数
                なし
            戻り値
                bool true : 初期化完了
                       false : エラー、アプリ終了
            備考
                侵入検知後に呼ばれる
        ----------------------------------------------------*/
        public bool StartProc12()
        {
            // Second start step of mode 1. It applies the access and network limits, starts the
            // periodic window-closing timers and records the start time used by DeleteScreenshots.
            CCommon.g_log.Print(0, "  StartProc12 [確認]");
            CCommon.debugMsg("StartProc12 -0");
            procMsg = "お待ちください";
            OnPropertyChanged("procMsg");

            // An empty mount drive means the data area is not usable, so start-up stops here.
            if (CCommon.g_CryptFile.MountDrive == "")
            {
                m_errMsg = "システム異常です。\r\nアプリを終了し、パソコンを再起動してください。";
                return false;
            }

            // USBドライブ強制抜き取り
            if (!CCommon.ProcessCheck())
            {
                // The empty text tells the caller to show no message.
                m_errMsg = "";          // メッセージ表示なし
                return false;
            }

            /*-----------------------------------------
                アクセス制限ドライバに情報を通知
            -----------------------------------------*/
            CCommon.g_log.Print(0, "  StartProc12 [制限をかける]");
            // Writes Def.dat and runs wbUSBSys.exe with /L:1, waiting up to five seconds.
            AccessRestricted(true);

            /*-----------------------------------------
                通信制限をかける
            -----------------------------------------*/
            CCommon.g_log.Print(0, "  StartProc12 [ネットワーク]");
            // A '1' at position 0 of the Restrict string turns on the network limit. The result of
            // Network is ignored.
            if (CCommon.m_strRestrict.Length >= 1 && CCommon.m_strRestrict[0] == '1')
            {
                CCommon.g_log.Print(0, "  StartProc12 [ネットワーク] する");
                Network(true);
            }

            /*-----------------------------------------
                ウインドタイトルの監視
            -----------------------------------------*/
            CCommon.g_log.Print(0, "  StartProc12 [ウインドタイトル監視]");
            // The general window checks run for every OS version.
            TimerCallback callback14 = new TimerCallback(timer14_Tick);
            // A due time of 0 makes the first tick run at once, and later ticks follow every 500
            // ms.
            m_timer14 = new Timer(callback14, null, 0, 500);

            // App & ユニバーサル OS
            if (CCommon.g_iOS==3)
            {
                // Store-app era timers, for g_iOS 3 only.
                CCommon.g_log.Print(0, "  StartProc12 [App]");
                TimerCallback callback13 = new TimerCallback(timer13_Tick);
                // Closes the foreground app window every second.
                m_timer13 = new Timer(callback13, null, 0, 1000);
                TimerCallback callback12 = new TimerCallback(timer12_Tick);
                // Closes the search pane every 500 ms.
                m_timer12 = new Timer(callback12, null, 0, 500);
            }
            // Timers and clipboard settings for g_iOS 4 only.
            if (CCommon.g_iOS==4)
            {
                CCommon.g_log.Print(0, "  StartProc12 [Universal]");
                TimerCallback callback15 = new TimerCallback(timer15_Tick);
                // Closes universal windows and turns off clipboard history every 500 ms.
                m_timer15 = new Timer(callback15, null, 0, 500);
                // クリップボードの機能を無効にする
                // クラウドクリップボード
                string strKey = @"HKEY_CURRENT_USER\SOFTWARE\Microsoft\Clipboard";
                string strValueName;
                // Cloud clipboard upload is turned off once here. timer15_Tick keeps turning off
                // the clipboard history value.
                strValueName = "CloudClipboardAutomaticUpload";
                try
                {
                    // Registry.GetValue returns null when the key is missing, and the int cast
                    // then throws into the empty catch. The default 0 applies only when the key
                    // exists but the value does not.
                    int iValue = (int)Registry.GetValue(strKey, strValueName, 0);
                    if (iValue == 1)
                    {
                        // Written only when the value is 1, so the registry is not touched if it
                        // is already off.
                        Registry.SetValue(strKey, strValueName, 0, RegistryValueKind.DWord);
                    }
                }
                catch (Exception)
                {
                    // レジストリの更新できません
                }
            }

            CCommon.g_log.Print(0, "  StartProc12 ==========");
            // From now on, screenshots created in this session are deleted by ExitProc1.
            m_StartTime = System.DateTime.Now;
            return true;
        }

        /// <summary>
        /// Timer (チャーム)
        /// </summary>
        private void timer12_Tick(Object o)
        {
            // Runs on a thread-pool thread, every 500 ms on g_iOS 3.
            CloseCharmFile();
        }
        /// <summary>
        /// Timer (動的)
        /// </summary>
        private void timer13_Tick(Object o)
        {
            // With false, CloseAppWindow closes only the foreground immersive window. It does not
            // end processes.
            CloseAppWindow(false);
        }
        /// <summary>
        /// Timer (常時)
        /// </summary>
        private void timer14_Tick(Object o)
        {
            // Stops work once Window_Closing has begun, although the timer may still fire until
            // ExitProc1 disposes it.
            if (m_bExitProc)
            {
                return;
            }
            // Acts only on the current foreground window.
            CheckWindowTitle();
            CheckGadgets();
            CheckIE();
            // The shutdown dialog check runs on g_iOS 4 only.
            if (CCommon.g_iOS == 4)
            {
                CloseShutdownDialog();
            }
            // Every caller shown passes true, so the search-control branch is the one that runs.
            SetSearchBox(true);     // 検索ボックス
            // Hides visible jump lists on g_iOS 2, 3 and 4.
            HideJumpList();
            // Re-hides the desktop icons each tick, in case the shell shows them again.
            DesktopLock(true);
        }
        /// <summary>
        /// Timer (ユニバーサルアプリ)
        /// </summary>
        private void timer15_Tick(Object o)
        {
            // Runs every 500 ms on g_iOS 4, so a universal window that opens is closed within
            // about half a second.
            CloseUniversalWindow();

            string strKey = @"HKEY_CURRENT_USER\SOFTWARE\Microsoft\Clipboard";
            string strValueName;
            // Clipboard history is forced off again each tick.
            strValueName = "EnableClipboardHistory";
            try
            {
                // Same null-cast behaviour as in StartProc12: a missing key ends in the empty
                // catch.
                int iValue = (int)Registry.GetValue(strKey, strValueName, 0);
                if (iValue == 1)
                {
                    Registry.SetValue(strKey, strValueName, 0, RegistryValueKind.DWord);
                }
            }
            catch (Exception)
            {
                // レジストリの更新できません
            }
        }

        /*----------------------------------------------------
            通信制限処理
            引数
                bool On/Off
            戻り値
                なし
            備考
        ----------------------------------------------------*/
        private bool Network(bool On)
        {
            // With On set, returns the native result, or false if the call throws. With it
            // cleared, it always returns true, even if the call threw.
            if (On)
            {
                try
                {
                    // For example, two entries plus the three built-in prefixes give five lines
                    // joined with "\n".
                    string strIP = string.Join("\n" , CCommon.m_strAllowURL.ToArray());
                    return WFP(true , strIP);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.Message , "Network");
                    return false;
                }
            }
            else
            {
                // Failures when lifting the limit are only shown in a box.
                try
                {
                    WFP(false,"");
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.Message , "Network");
                }
                return true;
            }
        }

        /*----------------------------------------------------
            アクセス制限ドライバに情報を通知
            引数
                bLimit : 0 off , other on
            戻り値
                なし
            備考
        ----------------------------------------------------*/
        private void AccessRestricted(bool bLimit)
        {
            // Passes the current limits to wbUSBSys.exe. When enabling, it rewrites Def.dat from
            // the lists read by initParam1. Both branches then launch the program with /L and /O.
            string strArg;                  // コマンド引数
            /*-----------------------------------------
                アクセス制限ドライバにデータ領域のドライブを通知
            -----------------------------------------*/
            if (bLimit)
            {
                // Reused as the key counter for each list below.
                int i;

                string strFileName;         // ファイル名

                // 定義ファイル名取得
                i = 0;
                // Def.dat is placed in a wbUSBSys folder under the user's temp path.
                strFileName = string.Format(@"{0}\wbUSBSys\Def.dat" , CCommon.m_strTmpPath);
                if (File.Exists(strFileName))
                {
                    // The old file is deleted first, so entries from a previous run with longer
                    // lists do not remain.
                    File.Delete(strFileName);
                }

                // ドライブ
                try
                {
                    // Writes just the drive letter of the mount drive. A failure, for example with
                    // no data area, is reported in a box and the other keys are still written.
                    CCommon.WritePrivateProfileString("Info", "Drive", CCommon.g_CryptFile.MountDrive.Substring(0, 1), strFileName);
                }
                catch
                {
                    MessageBox.Show("AccessRestricted:MountDrive");
                }

                // 制限
                CCommon.WritePrivateProfileString("Info", "Restrict", CCommon.m_strRestrict, strFileName);

                // プロセス設定
                i = 0;
                // Writes Disallow000 upward, the same key names initParam1 reads, with no gaps.
                for (; i < CCommon.m_strDisallowRun.Count; i++)
                {
                    string strValue;

                    strValue = CCommon.m_strDisallowRun[i];
                    // For example, the third entry is written as Disallow002.
                    string strKey = string.Format("Disallow{0:000}", i);
                    CCommon.WritePrivateProfileString("Info", strKey, strValue, strFileName);
                }
                i = 0;
                // Restrict keys are numbered from 000 in the same way.
                for (; i < CCommon.m_strRestrictRun.Count; i++)
                {
                    string strValue;

                    strValue = CCommon.m_strRestrictRun[i];
                    string strKey = string.Format("Restrict{0:000}", i);
                    CCommon.WritePrivateProfileString("Info", strKey, strValue, strFileName);
                }

                // URL
                i = 0;
                // The allowed URLs include the three built-in prefixes when the list was
                // non-empty.
                for (; i < CCommon.m_strAllowURL.Count; i++)
                {
                    string strValue;

                    strValue = CCommon.m_strAllowURL[i];
                    string strKey = string.Format("AllowURL{0:000}", i);
                    CCommon.WritePrivateProfileString("Info", strKey, strValue, strFileName);
                }

                // For example, on g_iOS 4 the arguments are "/L:1 /O:4".
                strArg = string.Format(@"/L:1 /O:{0}", CCommon.g_iOS.ToString());
            }
            else
            {
                // Disabling skips Def.dat and sends only /L:0 and the OS code.
                strArg = string.Format(@"/L:0 /O:{0}", CCommon.g_iOS.ToString());
            }

            string Command;

            // wbUSBSys.exe is looked for one folder above the application path.
            Command = string.Format(@"{0}\..\wbUSBSys.exe" , CCommon.g_AppPath);
            try
            {
                // Process.Start throws if the file is missing, and the catch shows the error in a
                // box.
                Process proc = Process.Start(Command, strArg);
                // Waits at most five seconds. The exit code is not checked, and the program may
                // still be running afterwards.
                proc.WaitForExit(5000);
            }
            catch (Exception e)
            {
                MessageBox.Show(e.Message, "wbUSBSys.exe");
            }
        }

        /*----------------------------------------------------
            スタートチェック
            引数
                なし
            戻り値
                なし
            備考
        ----------------------------------------------------*/
        private bool StartCheck1()
        {
            // Checks the required files in a fixed order and stops at the first one missing. Each
            // if assigns the result of File.Exists to sta and tests it, so sta ends false as soon
            // as a file is missing.
            bool sta = true;
            string strFile;

            // The first file checked is wbUSBSys.exe, one folder above the application path.
            strFile = string.Format(@"{0}\..\wbUSBSys.exe", CCommon.g_AppPath);
            if (sta = File.Exists(strFile))
            {
                strFile = string.Format(@"{0}\wbCrypt.exe", CCommon.g_AppPath);
                if (sta = File.Exists(strFile))
                {
                    strFile = string.Format(@"{0}\wbCrypt.sys", CCommon.g_AppPath);
                    if (sta = File.Exists(strFile))
                    {
                        strFile = string.Format(@"{0}\wbCrypt-x64.sys", CCommon.g_AppPath);
                        if (sta = File.Exists(strFile))
                        {
                            strFile = string.Format(@"{0}\wbUser.exe", CCommon.g_AppPath);
                            if (sta = File.Exists(strFile))
                            {
                                strFile = string.Format(@"{0}\wbUser-x64.exe", CCommon.g_AppPath);
                                if (sta = File.Exists(strFile))
                                {
                                    strFile = string.Format(@"{0}\wbWSWall.exe", CCommon.g_AppPath);
                                    if (sta = File.Exists(strFile))
                                    {
                                        strFile = string.Format(@"{0}\wbWSDll1.dll", CCommon.g_AppPath);
                                        if (sta = File.Exists(strFile))
                                        {
                                            strFile = CCommon.g_paramFile;
                                            // The parameter file is checked last, and its result
                                            // becomes the final value.
                                            sta = File.Exists(strFile);
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }
            // One generic message is shown, whichever file was missing.
            if (!sta)
            {
                MessageBox.Show("モジュールが欠落しています。\r\n管理機能で「USBメモリの初期化」をしてください。", CCommon.g_AppName, MessageBoxButton.OK);
            }
            return sta;
        }

        /*----------------------------------------------------
            データ領域管理ファイルのチェック
            引数
                なし
            戻り値
                bool
            備考
        ----------------------------------------------------*/
        private bool CheckUSBSystem()
        {
            // Has no checks and returns true, so StartProc11's USB system step always passes.
            return true;
        }

        /*----------------------------------------------------
            終了処理 Server
            引数
                なし
            戻り値
                なし
            備考
        ----------------------------------------------------*/
        private void ExitProc1()
        {
            // 監視の停止
            CCommon.g_log.Print(0, "  ExitProc1 [監視の停止]");
            // Timers are disposed first. A tick already running can still finish, but m_bExitProc
            // is already true, so timer14's body returns at once.
            if (m_timer12 != null)
            {
                m_timer12.Dispose();
            }
            if (m_timer13 != null)
            {
                m_timer13.Dispose();
            }
            if (m_timer14 != null)
            {
                m_timer14.Dispose();
            }
            if (m_timer15 != null)
            {
                m_timer15.Dispose();
            }

            // Autorun.inf削除
            CCommon.g_log.Print(0, "  ExitProc1 [Autorun.inf]");
            // Removes Autorun.inf from the stick's root if present.
            DeleteAutorun();

            // ユニバーサル アプリを閉じる
            CCommon.g_log.Print(0, "  ExitProc1 [ユニバーサル アプリを閉じる]");
            // Universal windows are closed once more on g_iOS 4, before the Explorer windows.
            if (CCommon.g_iOS == 4)
            {
                CloseUniversalWindow();
            }

            // エクスプローラを閉じる
            CCommon.g_log.Print(0, "  ExitProc1 [エクスプローラを閉じる]");
            CloseExplorerWindow(100);

            //クリップボードのクリア
            CCommon.g_log.Print(0, "  ExitProc1 [クリップボード]");
            // Clears the clipboard so copied data does not outlast the session.
            Clipboard.Clear();

            //スクリーンショットの削除
            DeleteScreenshots();

            // Screenshots created after StartProc12 finished are deleted just before this, on
            // g_iOS 3 and 4.
            CCommon.debugMsg("ExitProc1 -2");

            /*-----------------------------------------
                データ領域をアンマウント
            -----------------------------------------*/
            if (CCommon.g_CryptFile != null)
            {
                // Releases the data area with UnmountX and clears the reference. Mode 0 uses
                // Unmount instead.
                CCommon.debugMsg("ExitProc1 -2-2");
                CCommon.g_log.Print(0, "  ExitProc1 [データ領域開放]");
                CCommon.g_CryptFile.UnmountX();
                CCommon.g_CryptFile = null;
            }

            CCommon.debugMsg("ExitProc1 -3");
            // The network limit is lifted after the unmount, whether or not it had been turned on.
            Network(false);         // 通信制限解除
            // Launches wbUSBSys.exe with /L:0 and waits up to five seconds.
            AccessRestricted(false);// アクセス制限解除
            // Shows the desktop icon view again and closes any BaseBar toolbars.
            DesktopLock(false);

            // 常駐 パラメータ
            if (m_bUSBReject)
            {
                try
                {
                    string strCommand;
                    string strArg;

                    strCommand = string.Format(@"{0}\..\wbUSBSys.exe", CCommon.g_AppPath);
                    // For example, "/D:E /W:1" for a stick on E. The process is started without
                    // waiting.
                    strArg     = string.Format("/D:{0} /W:1", CCommon.g_codeFile.Substring(0, 1));
                    CCommon.g_log.Print(5, "  ExitProc1 [開放] {0} {1}" , strCommand , strArg);
                    Process.Start(strCommand, strArg);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.Message, "とりだし");
                }
            }

            // A fixed two-second pause before the window finishes closing.
            Thread.Sleep(2000);
        }
        #endregion

        #region 共通処理
        /*----------------------------------------------------
            デスクトップアイコンの表示切替
            引数
                なし
            戻り値
                なし
            備考
        ----------------------------------------------------*/
        void DesktopLock(bool bLock)
        {
            // Shows or hides the desktop icon view (ShowWindow 0 is SW_HIDE, 5 is SW_SHOW), then
            // closes every BaseBar toolbar that has a ReBarWindow32 child, whether locking or
            // unlocking.
            IntPtr hWnd;

            hWnd = CCommon.FindWindow("Progman",null);
            if (hWnd!=IntPtr.Zero)
            {
                // The icon view is normally a child of Progman. If it is not, the WorkerW windows
                // are searched instead.
                hWnd = CCommon.FindWindowEx(hWnd, IntPtr.Zero, "SHELLDLL_DefView", null);
                if (hWnd!=IntPtr.Zero)
                {
                    if (bLock)
                    {
                        CCommon.ShowWindow(hWnd, 0);
                    }
                    else
                    {
                        CCommon.ShowWindow(hWnd, 5);
                    }
                }
                else
                {
                    // Walks every top-level WorkerW window, because the icon view can be hosted
                    // under one of them.
                    hWnd = CCommon.FindWindowEx(IntPtr.Zero, IntPtr.Zero, "WorkerW",null);
                    while (hWnd!=IntPtr.Zero)
                    {
                        IntPtr      hWnd2;
                        hWnd2 = CCommon.FindWindowEx(hWnd, IntPtr.Zero, "SHELLDLL_DefView", null);
                        if (hWnd2!=IntPtr.Zero)
                        {
                            if (bLock)
                            {
                                CCommon.ShowWindow(hWnd2, 0);
                            }
                            else
                            {
                                CCommon.ShowWindow(hWnd2, 5);
                            }
                        }
                        // Passing the current window as the second argument continues the search
                        // after it.
                        hWnd = CCommon.FindWindowEx(IntPtr.Zero,hWnd , "WorkerW",null);
                    }
                }
            }

            hWnd = CCommon.FindWindowEx(IntPtr.Zero,IntPtr.Zero,"BaseBar",null);
            while (hWnd != IntPtr.Zero)
            {
                IntPtr      hWnd2;
                // Only BaseBar windows containing a ReBarWindow32 child are closed.
                hWnd2 = CCommon.FindWindowEx(hWnd, IntPtr.Zero, "ReBarWindow32", null);
                if (hWnd2 != IntPtr.Zero)
                {
                    // SendMessage waits until each close is processed, child first, then its
                    // BaseBar.
                    CCommon.SendMessage(hWnd2, CCommon.WM_CLOSE, IntPtr.Zero, IntPtr.Zero);
                    CCommon.SendMessage(hWnd, CCommon.WM_CLOSE, IntPtr.Zero, IntPtr.Zero);
                    // Reset to zero so the next search starts again from the first BaseBar,
                    // because the closed window can no longer serve as a starting point.
                    hWnd = IntPtr.Zero;
                }
                hWnd = CCommon.FindWindowEx(IntPtr.Zero,hWnd , "BaseBar",null);
            }
        }
        /*
            ユニバーサルアプリをクローズさせる
            [Windows.UI.Core.CoreWindow]
            [Microsoft.ZuneVideo]
            [ms-windows-store:PDP?PFN=Microsoft.ZuneVideo_8wekyb3d8bbwe&ocid=winstore_ts_videodetailpage]   Excep
            [Windows.UI.Core.CoreWindow]
            [InkNoteBook]   Excep
            [Windows.UI.Core.CoreWindow]
            [YouTube]
            [Windows.UI.Core.CoreWindow]
            [Bing Weather]
            [Windows.UI.Core.CoreWindow]
            [Microsoft.SkypeApp]
            [http://www.skype.com/][Skype]
        */
        void CloseAppWindow(bool bTerminate=false)
        {
            // Handles top-level CoreWindow windows of immersive processes. With bTerminate false
            // it posts WM_CLOSE only to the foreground one, and with true it terminates each
            // owning process. A foreground SearchResultsView window then receives a synthesized
            // Alt+F4.
            string strClass = "Windows.UI.Core.CoreWindow";
            IntPtr hWnd = CCommon.FindWindowEx(IntPtr.Zero, IntPtr.Zero, strClass, null);
            while (hWnd!=IntPtr.Zero)
            {
                IntPtr  hProcess;
                IntPtr  hProcess2;
                uint    dwPID;

                // The process id comes from the CoreWindow itself.
                GetWindowThreadProcessId(hWnd, out dwPID);
                // Query access is enough for IsImmersiveProcess. The handle is closed at the end
                // of each iteration.
                hProcess = CCommon.OpenProcess(CCommon.ProcessAccessFlags.QueryInformation, false, dwPID);
                if (hProcess!=IntPtr.Zero)
                {
                    // Non-immersive processes that own a window of this class are left alone.
                    if (IsImmersiveProcess(hProcess))
                    {
                        if (!bTerminate)
                        {
                            // Background app windows are not closed in this mode, only the one the
                            // user is looking at.
                            if (GetForegroundWindow() == hWnd)
                            {
                                // 閉じる
                                CCommon.PostMessage(hWnd,(uint)CCommon.WM.WM_CLOSE , IntPtr.Zero, IntPtr.Zero);
                            }
                        }
                        else
                        {
                            // Termination opens a second handle with full access, which is closed
                            // right after the call.
                            hProcess2 = CCommon.OpenProcess(CCommon.ProcessAccessFlags.All, false, dwPID);
                            if (hProcess2 != IntPtr.Zero)
                            {
                                TerminateProcess(hProcess2 , 0);
                                CCommon.CloseHandle(hProcess2);
                            }
                        }
                    }
                    CCommon.CloseHandle(hProcess);
                }
                // Continues with the next CoreWindow after the current one.
                hWnd = CCommon.FindWindowEx(IntPtr.Zero, hWnd , strClass , null);
            }

            // スマート検索
            strClass = "SearchResultsView";
            // The smart-search results window is closed only when it is in the foreground.
            hWnd = CCommon.FindWindowEx(IntPtr.Zero, IntPtr.Zero, strClass , null);
            while (hWnd!=IntPtr.Zero)
            {
                if (GetForegroundWindow()==hWnd)
                {
                    // Alt + F4
                    keybd_event(0x12, (byte)MapVirtualKey(0x12, 0), 0, (UIntPtr)0);	// AltKeyDown
                    // Alt stays down while F4 is pressed and released, then Alt is released. The
                    // keys go to whatever window has focus.
                    keybd_event(0x73, (byte)MapVirtualKey(0x73, 0), 0, (UIntPtr)0);	// VK_F4
                    keybd_event(0x73, (byte)MapVirtualKey(0x73, 0), 2, (UIntPtr)0);	// VK_F4
                    keybd_event(0x12, (byte)MapVirtualKey(0x12, 0), 2, (UIntPtr)0); // AltKeyUp
                }
                hWnd = CCommon.FindWindowEx(IntPtr.Zero, hWnd, strClass , null);
            }
        }
        
        /*
            ユニバーサルアプリをクローズさせる
                ファイル名を指定して実行
                LauncherTipWnd
                    空  LauncherTipTextblock

                Win + C
                Windows.UI.Core.CoreWindow
                LittyApps.Windows.CharmsBar.CharmsWindow
            備考
                ポップアップ型も閉じる
        */
        private void CloseUniversalWindow()
        {
            // Sends keystrokes to close some foreground shell panes on g_iOS 4, then posts
            // WM_CLOSE to every ApplicationFrameWindow hosting an immersive app, except frames
            // ExceptCheck accepts.
            IntPtr  hWnd;
            bool    bFound;
            bool    bSkip;
            StringBuilder   strText = new StringBuilder(256);
            string  strClass;

            // 表示されてるウインドを調べる
            hWnd = GetForegroundWindow();
            // Only the current foreground window is tested for the shell panes.
            if (hWnd != IntPtr.Zero)
            {
                bFound  = false;
                bSkip   = false;
                // The same buffer is reused for the class name and then for the title.
                CCommon.GetClassName(hWnd, strText, strText.Capacity);
                strClass = strText.ToString();
                CCommon.g_log.Print(5, "  CloseUniversalWindow class=[{0}]" , strClass);
                // The launcher tip menu is handled by switching away with Win+Tab and then
                // pressing Esc.
                if (string.Compare(strClass, "LauncherTipWnd", true) == 0)
                {
                    bFound  = true;
                    bSkip   = true;
                }
                else if (string.Compare(strClass, "Windows.UI.Core.CoreWindow", true) == 0)
                {
                    // Titles are compared whole with the Japanese UI texts, ignoring case, so a
                    // differently worded title does not match.
                    CCommon.GetWindowText(hWnd, strText, strText.Capacity);
                    string strTitle = strText.ToString();
                    CCommon.g_log.Print(5, "  CloseUniversalWindow title=[{0}]" , strTitle);
                    // Action Center and Ink Workspace take the Win+Tab path, while Cortana, Start,
                    // Search and Task View get Esc only.
                    if (string.Compare(strTitle, "アクション センター", true) == 0)
                    {   // アクションセンター MS_WINDOWS_CHARM LauncherTipTextBlock 
                        bFound  = true;
                        bSkip   = true;
                    }
                    else if (string.Compare(strTitle, "Cortana", true) == 0)
                    {
                        bFound  = true;
                    }
                    else if (string.Compare(strTitle, "Windows Ink Workspace", true) == 0)
                    {   // Windows Ink Workspace
                        bFound  = true;
                        bSkip   = true;
                    }
                    else if (string.Compare(strTitle, "スタート", true) == 0)
                    {
                        bFound  = true;
                    }
                    else if (string.Compare(strTitle, "検索", true) == 0)
                    {
                        bFound  = true;
                    }
                    else if (string.Compare(strTitle, "タスク ビュー", true) == 0)
                    {
                        bFound  = true;
                    }
                }
                if (bFound)
                {
                    // Win is held while Tab is pressed and released, then Win is released.
                    if (bSkip)
                    {
                        //Windows+Tabを発行
                        keybd_event(0x5B, (byte)MapVirtualKey(0x5B, 0), 0, (UIntPtr)0);	// winKeyDown
                        // 0x9 is VK_TAB.
                        keybd_event(0x9, (byte)MapVirtualKey(0x9, 0), 0, (UIntPtr)0);	// VK_TAB
                        keybd_event(0x9, (byte)MapVirtualKey(0x9, 0), 2, (UIntPtr)0);	// VK_TAB
                        keybd_event(0x5B, (byte)MapVirtualKey(0x5B, 0), 2, (UIntPtr)0); // winKeyUp
                        // The pause lets the view switch before Esc is sent.
                        Thread.Sleep(200);  // 次の画面になるまで待つ
                    }
                    // Escキー  
                    keybd_event(0x1B, (byte)MapVirtualKey(0x1B, 0), 0, (UIntPtr)0);	// VK_ESCAPE
                    // Esc is pressed and released for every matched pane, with or without the
                    // Win+Tab step.
                    keybd_event(0x1B, (byte)MapVirtualKey(0x1B, 0), 2, (UIntPtr)0);	// VK_ESCAPE
                }
            }

            // Second pass: application frames that host immersive apps.
            strClass = "ApplicationFrameWindow";
            hWnd = CCommon.FindWindowEx(IntPtr.Zero, IntPtr.Zero, strClass, null);
            while (hWnd != IntPtr.Zero)
            {
                IntPtr  hProcess;
                IntPtr  hForm;
                uint    dwPID;

                // Only frames with a CoreWindow child are considered.
                hForm   = CCommon.FindWindowEx(hWnd, IntPtr.Zero, "Windows.UI.Core.CoreWindow", null);
                if (hForm != IntPtr.Zero)
                {
                    // The process id is taken from the frame, not the child.
                    GetWindowThreadProcessId(hWnd, out dwPID);
                    hProcess    = CCommon.OpenProcess(CCommon.ProcessAccessFlags.QueryInformation, false, dwPID);
                    if (hProcess != IntPtr.Zero)
                    {
                        // Frames of non-immersive processes are skipped.
                        if (IsImmersiveProcess(hProcess))
                        {
                            // 対応外の場合は表示させる
                            if (!ExceptCheck(hWnd))
                            {
                                // Written at log level 5, like the other detailed window traces.
                                CCommon.g_log.Print(5, "  CloseUniversalWindow [ApplicationFrameWindow：けす]");
                                // Posted, not sent, so the loop does not wait for the app to
                                // close.
                                CCommon.PostMessage(hWnd, (uint)CCommon.WM.WM_CLOSE, IntPtr.Zero, IntPtr.Zero);
                            }
                        }
                        CCommon.CloseHandle(hProcess);
                    }
                }
                hWnd = CCommon.FindWindowEx(IntPtr.Zero, hWnd, strClass, null);
            }
        }

        /*----------------------------------------------------
                    除外するUniversalOSかチェックする
            引数
                hWnd : IntPtr
            戻り値
                bool true 除外
            備考
        ----------------------------------------------------*/
        private bool ExceptCheck(IntPtr hWnd)
        {
            // Returns true when any CoreWindow child of the frame has the title "Microsoft Text
            // Input Application", which keeps that frame open in CloseUniversalWindow.
            string strClass = "Windows.UI.Core.CoreWindow";
            IntPtr hForm;
            StringBuilder strText = new StringBuilder(256);

            // Walks every CoreWindow child of the given frame, not only the first one.
            hForm = CCommon.FindWindowEx(hWnd, IntPtr.Zero, strClass, null);
            while (hForm!=IntPtr.Zero)
            {
                // The title is compared whole, ignoring case.
                CCommon.GetWindowText(hForm,strText,strText.Capacity);
                if (string.Compare(strText.ToString(),"Microsoft Text Input Application",true)==0)
                {
                    return true;
                }
                hForm = CCommon.FindWindowEx(hWnd, hForm, strClass, null);
            }
            return false;
        }

        /*----------------------------------------------------
            別プロセスのウインドウをクローズさせる
            クローズ対象
                ガジェット
            引数
            戻り値
            備考
        ----------------------------------------------------*/
        private void CloseGadgets()
        {
            // Posts WM_CLOSE to windows of three classes in turn. Each loop repeats, with 100 ms
            // pauses, until FindWindow finds no window of that class.
            IntPtr hWnd;

            // For this class, the window title must also match "Windows Sidebar".
            hWnd = CCommon.FindWindow("SideBar_AppBarWindow","Windows Sidebar");
            while (hWnd!=IntPtr.Zero)
            {
                CCommon.PostMessage(hWnd,(uint)CCommon.WM.WM_CLOSE, IntPtr.Zero, IntPtr.Zero);
                Thread.Sleep(100);
                hWnd = CCommon.FindWindow("SideBar_AppBarWindow","Windows Sidebar");
            }

            // Any window of this class is closed, whatever its title.
            hWnd = CCommon.FindWindow("BasicWindow",null);
            while (hWnd!=IntPtr.Zero)
            {
                CCommon.PostMessage(hWnd,(uint)CCommon.WM.WM_CLOSE, IntPtr.Zero, IntPtr.Zero);
                Thread.Sleep(100);
                hWnd = CCommon.FindWindow("BasicWindow",null);
            }
            // The last class is handled the same way.
            hWnd = CCommon.FindWindow("_GD_mon",null);
            while (hWnd!=IntPtr.Zero)
            {
                CCommon.PostMessage(hWnd,(uint)CCommon.WM.WM_CLOSE, IntPtr.Zero, IntPtr.Zero);
                Thread.Sleep(100);
                hWnd = CCommon.FindWindow("_GD_mon",null);
            }
        }
        
        /*----------------------------------------------------
                    チャームファイルを閉じる
            引数
            戻り値
            備考
        ----------------------------------------------------*/
        private void CloseCharmFile()
        {
            // Sends Esc when a SearchPane window is in the foreground, which timer12 does every
            // 500 ms on g_iOS 3.
            string strClass = "SearchPane";
            IntPtr hWnd = CCommon.FindWindowEx(IntPtr.Zero, IntPtr.Zero, strClass, null);
            while (hWnd != IntPtr.Zero)
            {
                // Panes that are open but not in the foreground are left alone.
                if (GetForegroundWindow() == hWnd)
                {
                    // ESC
                    keybd_event(0x1B, (byte)MapVirtualKey(0x1B, 0), 0, (UIntPtr)0);	// VK_ESCAPE
                    keybd_event(0x1B, (byte)MapVirtualKey(0x1B, 0), 2, (UIntPtr)0);	// VK_ESCAPE
                }
                hWnd = CCommon.FindWindowEx(IntPtr.Zero, hWnd, strClass, null);
            }
        }

        /*----------------------------------------------------
            Windowsのシャットダウンを閉じる
            引数
            戻り値
            備考
        ----------------------------------------------------*/
        /*
            Class : #32770 Window Title : "Windows のシャットダウン"
        */
        private void CloseShutdownDialog()
        {
            // timer14_Tick already checks for g_iOS 4, and this method checks it again itself.
            if (CCommon.g_iOS == 4)
            {
                // The delegate is used only during this synchronous call, so it does not need to
                // be kept alive afterwards.
                EnumWindows(new EnumWindowsDelegate(CloseShutdownDialogProc), IntPtr.Zero);
            }
        }
        /// <summary>
        /// Static because it uses no instance state. It returns true in every case, so enumeration
        /// covers all top-level windows.
        /// </summary>
        private static bool CloseShutdownDialogProc(IntPtr hWnd, IntPtr lparam)
        {
            // Windows that were destroyed during enumeration or are hidden are skipped.
            if (!IsWindow(hWnd))
            {
                return true;
            }
            if (!IsWindowVisible(hWnd))
            {
                return true;
            }
            StringBuilder strText = new StringBuilder(256);
            CCommon.GetClassName(hWnd, strText, strText.Capacity);
            string strClass = strText.ToString();
            // Only standard dialog-class windows titled with the Japanese shutdown caption are
            // closed.
            if (string.Compare(strClass, "#32770", true) == 0)
            {
                CCommon.GetWindowText(hWnd, strText, strText.Capacity);
                if (string.Compare(strText.ToString(), "Windows のシャットダウン",true)==0)
                {
                    CCommon.PostMessage(hWnd,(uint)CCommon.WM.WM_CLOSE,IntPtr.Zero,IntPtr.Zero);
                    return true;
                }
            }
            // Any other window lets enumeration continue.
            return true;
        }
        /*----------------------------------------------------
            ウインドウのタイトル名よりクローズさせる
            引数
            戻り値
            備考
        ----------------------------------------------------*/
        private void CheckWindowTitle()
        {
            // Runs on a timer thread every 500 ms. It closes the foreground window if its class or
            // title is on the lists below, returning after the first match, and the m_strRestrict
            // flags switch the lists on and off.
            CCommon.g_log.Print(5, "  CheckWindowTitle [{0}]" , m_bExitProc.ToString());
            // The same guard as in timer14_Tick, checked again here.
            if (m_bExitProc)
            {
                return;
            }
            IntPtr hWnd = GetForegroundWindow();
            if (hWnd == IntPtr.Zero)
            {
                return;
            }
            // The foreground window may have closed since it was fetched.
            if (!CCommon.IsWindow(hWnd))
            {
                return;
            }

            // Both limits stay on unless the Restrict string has at least 5 characters. For
            // example, "10101" keeps both on, "10001" turns off only bLimit, and "10100" only
            // bRestrictRun.
            bool bLimit       = true;
            bool bRestrictRun = true;
            if (CCommon.m_strRestrict.Length >= 5)
            {
                if (CCommon.m_strRestrict[2] == '0')
                {
                    bLimit = false;         // エクスプロ－ラ等の制限しない
                }
                if (CCommon.m_strRestrict[4] == '0')
                {
                    bRestrictRun = false;
                }
            }

            // Reused first for the class name, then for titles.
            StringBuilder   strText = new StringBuilder(1024);

            CCommon.GetClassName(hWnd,strText,strText.Capacity);
            string strClass = strText.ToString();

            CCommon.g_log.Print(5, "  CheckWindowTitle class=[{0}]" , strClass);
            // An empty class name skips the class list but still allows the title checks below.
            if (strClass != "")
            {
                // Closes the foreground window if its class is on this list, for example the two
                // Explorer folder classes.
                if (bLimit)
                {
                    if (string.Compare(strClass, "ExploreWClass", true) == 0)
                    {
                        CCommon.PostMessage(hWnd, (uint)CCommon.WM.WM_CLOSE, IntPtr.Zero, IntPtr.Zero);
                        return;
                    }
                    if (string.Compare(strClass, "CabinetWClass", true) == 0)
                    {
                        CCommon.PostMessage(hWnd, (uint)CCommon.WM.WM_CLOSE, IntPtr.Zero, IntPtr.Zero);
                        return;
                    }
                    if (string.Compare(strClass, "KFWindow", true) == 0)
                    {
                        CCommon.PostMessage(hWnd, (uint)CCommon.WM.WM_CLOSE, IntPtr.Zero, IntPtr.Zero);
                        return;
                    }
                    // Any foreground window of this class is closed, whatever program owns it.
                    if (string.Compare(strClass, "Chrome_WidgetWin_1", true) == 0)
                    {
                        CCommon.PostMessage(hWnd, (uint)CCommon.WM.WM_CLOSE, IntPtr.Zero, IntPtr.Zero);
                        return;
                    }
                    if (string.Compare(strClass, "MozillaWindowClass", true) == 0)
                    {
                        CCommon.PostMessage(hWnd, (uint)CCommon.WM.WM_CLOSE, IntPtr.Zero, IntPtr.Zero);
                        return;
                    }
                    // Windows of class IEFrame are closed only when CCommon.g_KANIE is false.
                    if (!CCommon.g_KANIE)
                    {
                        if (string.Compare(strClass, "IEFrame", true) == 0)
                        {
                            CCommon.PostMessage(hWnd, (uint)CCommon.WM.WM_CLOSE, IntPtr.Zero, IntPtr.Zero);
                            return;
                        }
                    }
                    // A standard dialog is closed when its title is exactly "Internet Explorer".
                    if (string.Compare(strClass, "#32770", true) == 0)
                    {
                        CCommon.GetWindowText(hWnd, strText, strText.Capacity);
                        if (string.Compare(strText.ToString(), "Internet Explorer", true) == 0)
                        {
                            CCommon.PostMessage(hWnd, (uint)CCommon.WM.WM_CLOSE, IntPtr.Zero, IntPtr.Zero);
                            return;
                        }
                    }
                }
            }
            // Title checks apply only to windows whose style includes WS_CAPTION.
            int val = CCommon.GetWindowLong(hWnd,(int)CCommon.WL.GWL_STYLE);
            // The WS_CAPTION bits are tested in the GWL_STYLE value.
            if ((val & (int)CCommon.WS.WS_CAPTION)>0)
            {
                CCommon.GetWindowText(hWnd,strText,strText.Capacity);
                string strTitle = strText.ToString();
                CCommon.g_log.Print(5, "  CheckWindowTitle title=[{0}]" , strTitle);
                // The two-character test below needs at least two characters of title.
                if (strTitle.Length >= 2)
                {
                    if (bLimit)
                    {
                        // Titles ending in "保存" are the save-dialog case.
                        string strWork = strTitle.Substring(strTitle.Length - 2, 2);
                        if (string.Compare(strWork, "保存", true) == 0)
                        {
                            // Without g_KANIE, such a dialog is closed at once. With it, an empty
                            // allow list closes it as well.
                            if (CCommon.g_KANIE)
                            {
                                // 許可URLをチェックがなければ画面を閉じる
                                if (CCommon.m_strAllowURL.Count == 0)
                                {
                                    CCommon.PostMessage(hWnd, (uint)CCommon.WM.WM_CLOSE, IntPtr.Zero, IntPtr.Zero);
                                    return;
                                }
                                // IE で 名前を付けて保存は 除外
                                bool bExcept = false;

                                // Only the exact title "名前を付けて保存" can be exempt, and only when its
                                // parent's class is IEFrame or #32770.
                                if (strTitle == "名前を付けて保存")
                                {
                                    IntPtr hParent = GetParent(hWnd);
                                    if (hParent != IntPtr.Zero)
                                    {
                                        CCommon.GetClassName(hParent, strText, strText.Capacity);
                                        strClass = strText.ToString();
                                        if (string.Compare(strClass, "IEFrame", true) == 0)
                                        {
                                            bExcept = true;
                                        }
                                        if (string.Compare(strClass, "#32770", true) == 0)
                                        {
                                            bExcept = true;
                                        }
                                    }
                                }
                                // Any other save dialog is closed.
                                if (!bExcept)
                                {
                                    CCommon.PostMessage(hWnd, (uint)CCommon.WM.WM_CLOSE, IntPtr.Zero, IntPtr.Zero);
                                    return;
                                }
                            }
                            else
                            {
                                // This path closes every save dialog.
                                CCommon.PostMessage(hWnd, (uint)CCommon.WM.WM_CLOSE, IntPtr.Zero, IntPtr.Zero);
                                return;
                            }
                        }
                        // With g_KANIE, the download options dialog is closed as long as bLimit is
                        // on.
                        if (CCommon.g_KANIE)
                        {
                            if (string.Compare(strTitle, "ダウンロード オプション", true) == 0)
                            {
                                CCommon.PostMessage(hWnd, (uint)CCommon.WM.WM_CLOSE, IntPtr.Zero, IntPtr.Zero);
                                return;
                            }
                        }
                    }
                }
                // The run limits apply to titles of at least 7 characters, because of the suffix
                // test at the end.
                if (strTitle.Length >= 7)
                {
                    if (bRestrictRun)
                    {
                        if (string.Compare(strTitle, "ファイル名を指定して実行", true) == 0)
                        {
                            CCommon.PostMessage(hWnd, (uint)CCommon.WM.WM_CLOSE, IntPtr.Zero, IntPtr.Zero);
                            return;
                        }
                        if (string.Compare(strTitle, "コマンド プロンプト", true) == 0)
                        {
                            CCommon.PostMessage(hWnd, (uint)CCommon.WM.WM_CLOSE, IntPtr.Zero, IntPtr.Zero);
                            return;
                        }
                        if (string.Compare(strTitle, "管理者: コマンド プロンプト", true) == 0)
                        {
                            CCommon.PostMessage(hWnd, (uint)CCommon.WM.WM_CLOSE, IntPtr.Zero, IntPtr.Zero);
                            return;
                        }
                        if (string.Compare(strTitle, "Windows PowerShell", true) == 0)
                        {
                            CCommon.PostMessage(hWnd, (uint)CCommon.WM.WM_CLOSE, IntPtr.Zero, IntPtr.Zero);
                            return;
                        }
                        if (string.Compare(strTitle, "管理者: Windows PowerShell", true) == 0)
                        {
                            CCommon.PostMessage(hWnd, (uint)CCommon.WM.WM_CLOSE, IntPtr.Zero, IntPtr.Zero);
                            return;
                        }
                        // Any title ending in "cmd.exe", ignoring case, is closed. For example,
                        // "C:\Windows\system32\cmd.exe".
                        string strWork = strTitle.Substring(strTitle.Length - 7, 7);
                        if (string.Compare(strWork, "cmd.exe", true) == 0)
                        {
                            CCommon.PostMessage(hWnd, (uint)CCommon.WM.WM_CLOSE, IntPtr.Zero, IntPtr.Zero);
                            return;
                        }
                    }
                }
            }
        }

        /*----------------------------------------------------
                    ガジェット
            引数
                なし
            戻り値
                なし
            備考
        ----------------------------------------------------*/
        private void CheckGadgets()
        {
            // Closes the gadget windows on g_iOS 0, 1 and 2, unless position 2 of the Restrict
            // string is '0'. Unlike StartProc11, it does not act on -1.
            switch (CCommon.g_iOS)
            {
                // XPFamily
                case 0:
                // Vista Family
                case 1:
                // Win7 Family
                case 2:
                    // With a Restrict string shorter than 5 characters, the limit stays on.
                    bool    bLimit = true;
                    if (CCommon.m_strRestrict.Length >= 5)
                    {
                        if (CCommon.m_strRestrict[2] == '0')
                        {
                            bLimit = false;
                        }
                    }
                    if (!bLimit)
                    {
                        break;
                    }
                    // Called from timer14, so gadgets that reopen are closed again within about
                    // half a second.
                    CloseGadgets();
                    break;
            }
        }

        /*----------------------------------------------------
                    InternetExproler
            引数
                なし
            戻り値
                なし
            備考
        ----------------------------------------------------*/
        private void CheckIE()
        {
            // URLの指定なし
            if (CCommon.m_strAllowURL.Count == 0)
            {
                return;
            }

            SHDocVw.ShellWindows docs = new SHDocVw.ShellWindows();
            // Each window gets the same allow test.
            foreach (SHDocVw.IWebBrowser2 doc in docs)
            {
                bool bFlag = true;
                string locationURL = doc.LocationURL;
                // An empty URL, such as a window that has not navigated yet, is left alone.
                if (locationURL == "")
                {
                    bFlag = false;
                }
                else
                {
                    // CheckURL returns true when no allowed prefix matches, and that triggers the
                    // steps below.
                    bFlag = CheckURL(locationURL);
                }
                if (bFlag)
                {
                    try
                    {
                        // First try: stop loading and go back.
                        doc.Stop();
                        doc.GoBack();
                    }
                    catch
                    {
                        try
                        {
                            // If going back throws, for example with no history, it navigates to
                            // an about: page, which the built-in "about:" prefix allows.
                            doc.Navigate("about:NavigationCanceled");
                        }
                        catch
                        {
                            try
                            {
                                // As a last resort the window is quit. Any exception from that is
                                // ignored.
                                doc.Quit();
                            }
                            catch{}
                        }
                    }
                }
            }
        }
        /*----------------------------------------------------
            URL認証
        ----------------------------------------------------*/
        private bool CheckURL(string locationURL)
        {
            foreach (var str in CCommon.m_strAllowURL)
            {
                // Compares only str.Length characters from the start of both strings, so each
                // entry works as a prefix.
                if (string.Compare(str,0,locationURL,0,str.Length,true)==0)
                {
                    return false;
                }
            }
            // No prefix matched, so the caller blocks this location.
            return true;
        }

        /*----------------------------------------------------
            検索ボックスにフォーカスを設定する。
            引数
            戻り値
            備考
        ----------------------------------------------------*/
        private void SetSearchBox(bool bLimit)
        {
            // Acts on g_iOS 1 and 2 only. The Restrict flag at position 2 switches it off, as it
            // does for the other window checks.
            switch (CCommon.g_iOS)
            {
                // Vista
                case 1:
                // Windows 7
                case 2:
                    // 制限解除の有無チェック
                    bool    bRestrictRun = true;
                    // As elsewhere, a Restrict string shorter than 5 characters leaves the limit
                    // on.
                    if (CCommon.m_strRestrict.Length >= 5)
                    {
                        if (CCommon.m_strRestrict[2] == '0')
                        {
                            bRestrictRun = false;
                        }
                    }
                    if (!bRestrictRun)
                    {
                        break;
                    }

                    IntPtr      hWnd;
                    if (bLimit)
                    {
                        // Looks for the open Start menu by class and by its Japanese title.
                        hWnd = CCommon.FindWindow("DV2ControlHost", "スタート メニュー");
                        if (hWnd != IntPtr.Zero)
                        {
                            // Vista
                            if (CCommon.g_iOS == 1)
                            {
                                // On g_iOS 1 it closes the Start menu's "Search Control" child.
                                hWnd = CCommon.FindWindowEx(hWnd,IntPtr.Zero,"Search Control",null);
                                if (hWnd!=IntPtr.Zero)
                                {
                                    CCommon.PostMessage(hWnd,(uint)CCommon.WM.WM_CLOSE,IntPtr.Zero,IntPtr.Zero);
                                }
                                break;
                            }
                            // Windows 7
                            if (CCommon.g_iOS == 2)
                            {
                                // On g_iOS 2 it closes the "Search Box" child instead.
                                hWnd = CCommon.FindWindowEx(hWnd, IntPtr.Zero, "Search Box" , null);
                                if (hWnd!=IntPtr.Zero)
                                {
                                    CCommon.PostMessage(hWnd,(uint)CCommon.WM.WM_CLOSE,IntPtr.Zero,IntPtr.Zero);
                                }
                                break;
                            }
                        }
                    }
                    else
                    {
                        // Reached only with bLimit false: posts message 0x4D to the taskbar
                        // window.
                        hWnd = CCommon.FindWindow("Shell_TrayWnd" , null);
                        if (hWnd!=IntPtr.Zero)
                        {
                            CCommon.PostMessage(hWnd, 0x4D , IntPtr.Zero , IntPtr.Zero );
                        }
                    }
                    break;
            }
        }

        /*----------------------------------------------------
            ジャンプリストを隠す
            引数
            戻り値
            備考
        ----------------------------------------------------*/
        /*
            DV2ControlHost
        */
        private void HideJumpList()
        {
            // Hides visible jump lists unless position 2 of the Restrict string is '0'.
            bool    bRestrictRun = true;

            if (CCommon.m_strRestrict.Length >= 5)
            {
                if (CCommon.m_strRestrict[2] == '0')
                {
                    bRestrictRun = false;
                }
            }
            if (!bRestrictRun)
            {
                return;
            }

            IntPtr  hWnd;
            switch (CCommon.g_iOS)
            {
                case 2:
                case 3:
                    // On g_iOS 2 and 3 the jump list is found by class and by its Japanese title.
                    hWnd = CCommon.FindWindowEx(IntPtr.Zero , IntPtr.Zero , "DV2ControlHost" , "ジャンプ リスト");
                    if (hWnd!=IntPtr.Zero)
                    {
                        // ShowWindow is called only for windows currently visible, and 0 hides
                        // them.
                        if (CCommon.IsWindowVisible(hWnd))
                        {
                            CCommon.ShowWindow(hWnd,0);
                        }
                    }
                    break;
                case 4:
                    // On g_iOS 4 every top-level CoreWindow is checked by its title.
                    StringBuilder strText = new StringBuilder(1024);
                    string strClass = "Windows.UI.Core.CoreWindow";
                    hWnd = CCommon.FindWindowEx(IntPtr.Zero, IntPtr.Zero, strClass, null);
                    while (hWnd!=IntPtr.Zero)
                    {
                        CCommon.GetWindowText(hWnd,strText,strText.Capacity);
                        string strWork = strText.ToString();
                        // IndexOf greater than 0 requires the text to appear after the start of
                        // the title. A title that begins with it does not match.
                        if (strWork.IndexOf("ジャンプ リスト") > 0)
                        {
                            if (CCommon.IsWindowVisible(hWnd))
                            {
                                CCommon.ShowWindow(hWnd, 0);
                            }
                        }
                        hWnd=CCommon.FindWindowEx(IntPtr.Zero,hWnd,strClass,null);
                    }
                    break;
            }
        }

        /*----------------------------------------------------
            autorun.infを削除する
            引数
            戻り値
            備考
        ----------------------------------------------------*/
        private void DeleteAutorun()
        {
            // Deletes Autorun.inf from the stick's root. A missing file is skipped.
            string strPath;     // Autorun.inf への 
            // For example, "E:\Autorun.inf" when the code file is on E.
            strPath = string.Format(@"{0}\Autorun.inf" , CCommon.g_codeFile.Substring(0, 2));
            if (!File.Exists(strPath))
            {
                return;
            }

            try
            {
                // Deleted permanently, not to the recycle bin. Errors show only the library's
                // error dialog, and any exception is ignored.
                FileSystem.DeleteFile(strPath, UIOption.OnlyErrorDialogs, RecycleOption.DeletePermanently, UICancelOption.DoNothing);
            }
            catch { }
        }

        /*----------------------------------------------------
            スクリーンショットの削除
            引数
            戻り値
            備考
        ----------------------------------------------------*/
        private void DeleteScreenshots()
        {
            // On g_iOS 3 and 4, deletes files in Pictures\Screenshots created after m_StartTime.
            // For other values it does nothing.
            int os = CCommon.g_iOS;
            switch(os)
            {
                case 3:
                case 4:
                    CCommon.g_log.Print(0, "  DeleteScreenshots 開始=[{0}]" , m_StartTime.ToString("yyyy/MM/dd HH:mm:ss"));
                    // Only the Screenshots folder under the user's Pictures folder is searched.
                    string path = string.Format("{0}\\Screenshots" , Environment.GetFolderPath(Environment.SpecialFolder.MyPictures));
                    if (!Directory.Exists(path))
                    {
                        break;
                    }
                    // Only the top level is listed. Subfolders are not searched.
                    string[] strFiles = Directory.GetFiles(
                                            path,
                                            "*",
                                            System.IO.SearchOption.TopDirectoryOnly
                    );

                    foreach (string fpath in strFiles)
                    {
                        System.DateTime dt = System.IO.File.GetCreationTime(fpath);
                        // For example, if StartProc12 finished at 10:00, a screenshot created at
                        // 10:05 is deleted and one from 09:55 is kept. Failed deletes are ignored.
                        if (dt> m_StartTime)
                        {
                            try
                            {
                                File.Delete(fpath);
                            }
                            catch {}
                        }
                    }
                break;
            }
        }
        #endregion
    }
}

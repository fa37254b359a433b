/*
 * Runs a startup sequence whose branch is chosen by CCommon.g_execMode. Each branch runs a first
 * start procedure on a worker thread, shows a modal password dialog, then runs a second start
 * procedure; a false result or a cancelled dialog closes the control. Mode 1 also calls initParam1
 * first and may show a notes dialog. When every step succeeds, the control hides itself and opens
 * Type2_Window_Main on CCommon.g_CryptFile.MountDrive as an owned window.
 */
using System.IO.Packaging;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Controls.Primitives;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using System.Security;
using System.Threading.Tasks;

namespace belneNo
{
    /// <summary>
    /// Type2_Window_Control.xaml の相互作用ロジック
    /// </summary>
    public partial class Type2_Window_Control : ccControl
    {

        public Type2_Window_Control()
        {
            this.InitializeComponent();
            // Only mode 1 gets the first colour; every other value of g_execMode gets the second.
            if (CCommon.g_execMode == 1)
            {
                Background = new System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromArgb(0xFF, 0x79, 0x8B, 0xC5));
            }
            else
            {
                Background = new System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromArgb(0xFF, 0x55, 0xD1, 0xC8));
            }
        }

        /// <summary>
        /// The awaits keep the UI thread responsive while the start procedures run; the dialogs and
        /// the main window are created back on the UI thread after each await.
        /// </summary>
        private async void Window_ContentRendered(object sender, System.EventArgs e)
        {
            bool blnRet;
            if (CCommon.g_execMode == 1)
            {
                initParam1();
                {
                    int iNoShowMemo = 0;
                    try
                    {
                        // A missing value yields the default 0, but a missing key makes GetValue
                        // return null, and the int cast then throws; the empty catch keeps 0, so
                        // the notes dialog is shown in both cases.
                        string strKey = string.Format("HKEY_CURRENT_USER\\{0}", @"SOFTWARE\ZalveBex\wbWorkSS\wbUSBSys");
                        iNoShowMemo = (int)Microsoft.Win32.Registry.GetValue(strKey, "NoShowMemo", 0);
                    }
                    catch { }
                    if (iNoShowMemo == 0)
                    {
                        Type2_Window_Notes oNotes = new Type2_Window_Notes();
                        oNotes.Owner = this;
                        // ShowDialog blocks until the notes dialog closes, and its result is
                        // ignored, so the sequence always continues.
                        oNotes.ShowDialog();
                        oNotes.Activate();
                    }
                }
                blnRet = await Task.Run(CallStartProc11);
                if (!blnRet)
                {
                    // A failing step may leave m_errMsg empty, in which case the control closes
                    // without a message.
                    if (m_errMsg != "")
                    {
                        CCommon.wbMessageBox(this, m_errMsg, CCommon.g_AppName);
                    }
                    this.Close();
                    return;
                }
                Type2_Window_Password1 wnd = new Type2_Window_Password1();
                wnd.Owner = this;

                // ShowDialog returns bool?, so both false and null count as a cancel.
                if (wnd.ShowDialog() != true)
                {
                    procMsg = "終了しています";
                    OnPropertyChanged("procMsg");
                    CCommon.DoEvents();
                    this.Close();
                    return;
                }
                blnRet = await Task.Run(CallStartProc12);
                if (!blnRet)
                {
                    if (m_errMsg != "")
                    {
                        CCommon.wbMessageBox(this, m_errMsg, CCommon.g_AppName);
                    }
                    this.Close();
                    return;
                }
            }
            else
            {
                // This 200 ms pause blocks the UI thread before the first step of the non-1
                // branch.
                System.Threading.Thread.Sleep(200);
                blnRet = await Task.Run(CallStartProc01);
                if (!blnRet)
                {
                    if (m_errMsg != "")
                    {
                        CCommon.wbMessageBox(this, m_errMsg, CCommon.g_AppName);
                    }
                    this.Close();
                    return;
                }
                Type2_Window_Password0 wnd = new Type2_Window_Password0(false);
                wnd.Owner = this;

                if (wnd.ShowDialog() != true)
                {
                    procMsg = "終了しています";
                    OnPropertyChanged("procMsg");
                    CCommon.DoEvents();
                    this.Close();
                    return;
                }
                blnRet = await Task.Run(CallStartProc02);
                if (!blnRet)
                {
                    if (m_errMsg != "")
                    {
                        CCommon.wbMessageBox(this, m_errMsg, CCommon.g_AppName);
                    }
                    this.Close();
                    return;
                }
            }
            procMsg = "終了しています";
            OnPropertyChanged("procMsg");
            // The control is hidden, not closed, because in WPF closing an owner window also
            // closes the windows it owns, including the main window.
            Visibility = Visibility.Hidden;
            _main_ = new Type2_Window_Main(CCommon.g_CryptFile.MountDrive, _watcher);
            _main_.Owner = this;
            _main_.Show();
        }
        /// <summary>
        /// These wrappers hand each start procedure to Task.Run as a Func&lt;bool&gt;, so its
        /// result can be awaited.
        /// </summary>
        private bool CallStartProc11()
        {
            return StartProc11();
        }
        private bool CallStartProc12()
        {
            return StartProc12();
        }
        private bool CallStartProc01()
        {
            return StartProc01();
        }
        private bool CallStartProc02()
        {
            return StartProc02();
        }
    }
}

/*
 * Defines four WPF dialogs: a plain message box, a notes window, and two password dialogs built on
 * ccPassword. Both password dialogs let the user drag the window by its title label. Each runs the
 * chosen operation on a worker thread while a one-second DispatcherTimer shows elapsed seconds in
 * LblCount, and reports the outcome through DialogResult. Type2_Window_Password0 picks one of
 * three modes from whether CCommon.g_codeFile exists and from its constructor flag.
 * Type2_Window_Password1 only handles mode 0 and closes when that file is absent.
 */
using Microsoft.Win32;
using System;
using System.Windows;
using Microsoft.VisualBasic;
using System.Windows.Controls;
using System.Threading.Tasks;
using System.Windows.Threading;

namespace belneNo
{
    /// <summary>
    /// Type2_Window_MessageBox.xaml の相互作用ロジック
    /// </summary>
    public partial class Type2_Window_MessageBox : Window
    {
        public Type2_Window_MessageBox()
        {
            InitializeComponent();
        }
    }


    /// <summary>
    /// Type2_Window_Notes.xaml の相互作用ロジック
    /// </summary>
    public partial class Type2_Window_Notes : ccNotes
    {
        public Type2_Window_Notes()
        {
            InitializeComponent();
            // Bindings in the notes XAML resolve against this window's own properties, so they
            // need the window as their DataContext.
            DataContext = this;
        }

        private void ccNotes_Loaded(object sender, RoutedEventArgs e)
        {
            // Pressing the left button on the title label starts DragMove, so the borderless
            // window can be moved by its title.
            lblTitle.MouseLeftButtonDown += (param0, param1) => { DragMove(); };
        }

        private void ccNotes_ContentRendered(object sender, EventArgs e)
        {
            // showMsg runs only once the content has rendered, and Activate then brings the window
            // to the foreground.
            this.showMsg();
            Activate();
        }

        private void OnClose(object sender, RoutedEventArgs e)
        {
            Close();
        }

    }


    /// <summary>
    /// Type2_Window_Password0 の相互作用ロジック
    /// </summary>
    public partial class Type2_Window_Password0 : ccPassword
    {
        /// <summary>
        /// The change flag takes effect only when CCommon.g_codeFile exists; without that file the
        /// dialog goes to mode 2 whatever the flag says.
        /// </summary>
        public Type2_Window_Password0(bool change)
        {
            InitializeComponent();
            this.pwChenge = change;

            lblTitle.MouseLeftButtonDown += (param0, param1) => { DragMove(); };
            // A mode of -1 means no operation has been chosen yet; Window_ContentRendered sets 0,
            // 1 or 2 before OK can act on it.
            mode = -1;
            // The timer is created here but runs only while an operation is in progress, between
            // Start and Stop in OnOK or OnCancel.
            _Timer1 = new System.Windows.Threading.DispatcherTimer();
            _Timer1.Interval = new TimeSpan(0, 0, 1);
            _Timer1.Tick += _Timer1_Tick;
        }

        /// <summary>
        /// Each one-second tick adds one to m_Count, so a task that runs about three seconds leaves
        /// LblCount showing "3".
        /// </summary>
        void _Timer1_Tick(object sender, EventArgs e)
        {
            m_Count++;
            LblCount.Content = m_Count.ToString();
        }

        private void Window_ContentRendered(object sender, EventArgs e)
        {
            // g_execMode 1 gives the background RGB 121,139,197, and any other value gives RGB
            // 85,209,200.
            if (CCommon.g_execMode == 1)
                this.Background = new System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 121, 139, 197));
            else
                this.Background = new System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 85, 209, 200));

            passwordPanel.Visibility = System.Windows.Visibility.Visible;
            waitPanel.Visibility = System.Windows.Visibility.Hidden;

            // Mode selection: if the file exists, the change flag gives 1 and no flag gives 0; if
            // it is missing, mode 2 follows, but only after both checks below pass.
            if (System.IO.File.Exists(CCommon.g_codeFile))
            {
                if (pwChenge)
                {
                    LblMsg1.Content = "新しいパスワード：";
                    mode = 1;
                }
                else
                {
                    LblMsg1.Content = "パスワード：";
                    mode = 0;
                }
            }
            else
            {
                LblMsg1.Content = "新しいパスワード：";
                // If MemoryCheck fails, or the user does not answer Yes to the time warning, the
                // window closes without setting DialogResult.
                if (!MemoryCheck())
                {
                    Close();
                    return;
                }
                string msg = "データ領域の作成には時間がかかります。\n" + "  1GB:約５分 , 4GB:約10分  (環境により異なります)\n"+ "継続しますか？" ;
                if (CCommon.wbMessageBox(this, msg, CCommon.g_AppName, MessageBoxButton.YesNo) != MessageBoxResult.Yes)
                {
                    Close();
                    return;
                }
                mode = 2;
            }

            // In modes 1 and 2 a new password is being entered, so the check box starts ticked and
            // PasswordChar starts as (char)0, the same state OnCheckClick sets.
            if (mode!=0)
            {
                chkPasswd.IsChecked = true;
                txtPasswd.PasswordChar = (char)0;
            }
            txtPasswd.Focus();
        }

        private async void OnOK(object sender, RoutedEventArgs e)
        {
            var passwd = txtPasswd.Text;
            // An empty entry does nothing except put focus back in the box; the dialog stays open.
            if (passwd.Length == 0)
            {
                txtPasswd.Focus();
                return;
            }
            // Double quotes are rejected only in modes 1 and 2, when a password is being set; mode
            // 0 accepts any text.
            if (mode == 1 || mode == 2)
            {
                if (passwd.Contains("\""))
                {
                    CCommon.wbMessageBox(this, "ダブルクォーテーション(\")は利用できません。", CCommon.g_AppName, MessageBoxButton.OK);
                    txtPasswd.Focus();
                    return;
                }
            }
            
            // The input panel is swapped for the wait panel, and cmdPanel is disabled below, so OK
            // and Cancel cannot fire again while the task runs.
            passwordPanel.Visibility = System.Windows.Visibility.Hidden;
            waitPanel.Visibility = System.Windows.Visibility.Visible;
            Prog.IsIndeterminate = true;

            // The text is stored in an inherited field before Task.Run so the worker can read it:
            // mode 1 stores it as the new password, and modes 0 and 2 store it as the password.
            if (mode == 1)
                m_strNewPassword = passwd;
            else
                m_strPassword = passwd;

            cmdPanel.IsEnabled = false;

            bool flg = false;
            LblCount.Content = "";
            _Timer1.Start();
            switch (mode)
            {
                case 0: //Mount
                    // Awaiting Task.Run keeps the UI thread free, so timer ticks keep updating the
                    // count while MountProc runs.
                    flg = await Task.Run(() => MountProc());
                    _Timer1.Stop();
                    if (flg)
                    {
                        DialogResult = true;
                        Close();
                    }
                    else
                    {
                        // After a failed mount the input panel and buttons come back, so the user
                        // can try again without reopening the dialog.
                        passwordPanel.Visibility = System.Windows.Visibility.Visible;
                        waitPanel.Visibility = System.Windows.Visibility.Hidden;
                        Prog.IsIndeterminate = false;
                        cmdPanel.IsEnabled = true;
                    }
                    break;

                case 1: //PW Chenge
                    flg = await Task.Run(() => PWCangeProc());
                    _Timer1.Stop();
                    WriteProcData("C");     //トレースログ動作時間
                    if (flg)
                    {
                        DialogResult = true;
                        Close();
                    }
                    else
                    {
                        // A failed change remounts with the current password, as cancel does, and
                        // the dialog closes either way; its result then shows only whether that
                        // mount succeeded.
                        CCommon.wbMessageBox(this, "パスワードを変更できませんでした。", CCommon.g_AppName, MessageBoxButton.OK);
                        LblCount.Content = "";
                        // The counter is reset before the second operation so LblCount counts from
                        // zero for MountProc2.
                        m_Count = 0;
                        _Timer1.Start();
                        flg = await Task.Run(() => MountProc2());
                        _Timer1.Stop();
                        if (flg)
                            DialogResult = true;
                        else
                            DialogResult = false;

                        Close();
                    }
                    break;

                case 2: //format
                    // In mode 2 the dialog closes after one attempt whatever the outcome, and
                    // DialogResult carries the result of FileFormatProc.
                    flg = await Task.Run(() => FileFormatProc());
                    _Timer1.Stop();
                    WriteProcData("M");     //トレースログ動作時間
                    if (flg)
                        DialogResult = true;
                    else
                        DialogResult = false;

                    Close();
                    break;

            }  //switch (mode)
            // Every path through OnOK ends here, so the next attempt after a failed mount starts
            // counting from zero.
            m_Count = 0;
        }

        private void OnCancel(object sender, RoutedEventArgs e)
        {
            // In mode 1, cancelling still runs MountProc2, and DialogResult reports whether that
            // call succeeded; in other modes it is simply false.
            if (mode == 1)
            {
                passwordPanel.Visibility = System.Windows.Visibility.Hidden;
                waitPanel.Visibility = System.Windows.Visibility.Visible;
                Prog.IsIndeterminate = true;
                cmdPanel.IsEnabled = false;
                LblCount.Content = "";
                _Timer1.Start();
                CCommon.DoEvents();
              
                // Unlike OnOK, this call runs directly on the UI thread rather than through
                // Task.Run.
                if (MountProc2())
                    DialogResult = true;
                else
                    DialogResult = false;

                _Timer1.Stop();
            }
            else
            {
                DialogResult = false;
            }
            Close();
        }

        /// <summary>
        /// Ticking the box sets PasswordChar to (char)0, and unticking it sets '*'.
        /// </summary>
        private void OnCheckClick(object sender, RoutedEventArgs e)
        {
            if (chkPasswd.IsChecked == true)
            {
                txtPasswd.PasswordChar = (char)0;
            }
            else
            {
                txtPasswd.PasswordChar = '*';
            }
        }
    }



    /// <summary>
    /// Type2_Window_Password1 の相互作用ロジック
    /// </summary>
    public partial class Type2_Window_Password1 : ccPassword
    {
        /// <summary>
        /// This variant fixes pwChenge to false and later only ever sets mode 0, so it can mount
        /// but never change a password or format.
        /// </summary>
        public Type2_Window_Password1()
        {
            InitializeComponent();
            lblTitle.MouseLeftButtonDown += (param0, param1) => { DragMove(); };
            pwChenge = false;
            mode = -1;
            _Timer1 = new System.Windows.Threading.DispatcherTimer();
            _Timer1.Interval = new TimeSpan(0, 0, 1);
            _Timer1.Tick += _Timer1_Tick;
        }

        void _Timer1_Tick(object sender, EventArgs e)
        {
            m_Count++;
            LblCount.Content = m_Count.ToString();
        }

        private void Window_ContentRendered(object sender, EventArgs e)
        {
            if (CCommon.g_execMode == 1)
                this.Background = new System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 121, 139, 197));
            else
                this.Background = new System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 85, 209, 200));

            passwordPanel.Visibility = System.Windows.Visibility.Visible;
            waitPanel.Visibility = System.Windows.Visibility.Hidden;

            // Without CCommon.g_codeFile there is nothing to mount, so the window closes at once
            // and DialogResult is never set.
            if (System.IO.File.Exists(CCommon.g_codeFile))
            {
                LblMsg1.Content = "パスワード：";
                mode = 0;
            }
            else
            {
                Close();
                return;
            }
            txtPasswd.Focus();
        }

        private async void OnOK(object sender, RoutedEventArgs e)
        {
            var passwd = txtPasswd.Text;
            if (passwd.Length == 0)
            {
                txtPasswd.Focus();
                return;
            }

            passwordPanel.Visibility = System.Windows.Visibility.Hidden;
            waitPanel.Visibility = System.Windows.Visibility.Visible;
            Prog.IsIndeterminate = true;

            // Unlike Type2_Window_Password0, this dialog has no double-quote check, because it
            // only mounts.
            m_strPassword = passwd;
            cmdPanel.IsEnabled = false;

            bool flg = false;
            LblCount.Content = "";
            _Timer1.Start();
            flg = await Task.Run(() => MountProc());
            _Timer1.Stop();


            if (flg)
            {
                DialogResult = true;
                Close();
            }
            else
            {
                // On failure the input panel is restored for another try, and m_Count is reset
                // just below.
                passwordPanel.Visibility = System.Windows.Visibility.Visible;
                waitPanel.Visibility = System.Windows.Visibility.Hidden;
                Prog.IsIndeterminate = false;
                cmdPanel.IsEnabled = true;
            }
            m_Count = 0;
        }

        private void OnCancel(object sender, RoutedEventArgs e)
        {
            // Cancel always reports false here, since this dialog has no mounted state to restore.
            DialogResult = false;
            Close();
        }

        private void OnCheckClick(object sender, RoutedEventArgs e)
        {
            if (chkPasswd.IsChecked == true)
            {
                txtPasswd.PasswordChar = (char)0;
            }
            else
            {
                txtPasswd.PasswordChar = '*';
            }
        }
    }

}

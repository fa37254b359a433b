/*
 * Shows a folder tree as a file list in lv1 and runs file commands on it, starting from the drive
 * passed to the constructor. CCommon.g_execMode chooses between two layouts: in mode 1 a single
 * file can be opened in its associated application or duplicated, and in the other mode items are
 * copied between drives through the clipboard and drag and drop. Most commands are List_* methods
 * that report whether they apply when bExec is false, which the menus' Loaded handlers use. With
 * bExec true they run the command and then call List_Refresh, which reloads dataFolder through
 * m_FolderItems. Window_Loaded must run before Window_ContentRendered, because TitleSet picks the
 * active controls that the later steps use. Changing the password unmounts CCommon.g_CryptFile on
 * a worker thread and then remounts it through a dialog.
 */
using Microsoft.VisualBasic.FileIO;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Interop;
using System.Windows.Threading;

namespace belneNo
{
    public partial class Type2_Window_Main : Window
    {
        /// <summary>
        /// Backing field for dataFolder. Always assign through the property so the up buttons, the
        /// folder label and the scroll position stay in step with it.
        /// </summary>
        private string _dataFolder;

        /// <summary>
        /// Created in Window_Loaded with a 1.5-second interval; its Tick handler has an empty body.
        /// </summary>
        private DispatcherTimer _timer;

        /// <summary>
        /// Read from CCommon.g_execMode on every access, so each check sees the current global.
        /// Value 1 selects one layout and command set; any other value selects the other.
        /// </summary>
        private int execMode => CCommon.g_execMode;

        /// <summary>
        /// Current folder shown in lv1. Setting it does not reload the list, so callers pair it
        /// with m_FolderItems.SetPath or List_Refresh.
        /// </summary>
        private string dataFolder
        {
            get
            {
                return _dataFolder;
            }
            set
            {
                _dataFolder = value;
                // A drive root such as "E:\" has length 3, so both up buttons are disabled there,
                // while "E:\Docs" (length 7) enables them. This keeps OnUpFolder from asking for
                // the parent of a root.
                btnUp0.IsEnabled = value.Length > 3;
                btnUp1.IsEnabled = value.Length > 3;
                lblFolder.Content = value;
                // Scrolls to the first item of whatever the list holds at that moment. Any
                // exception while the list is changing is swallowed, so the setter does not fail
                // here.
                try
                {
                    if (lv1.Items.Count > 0)
                    {
                        object item = lv1.Items.GetItemAt(0);
                        lv1.ScrollIntoView(item);
                    }
                }
                catch
                {
                }
            }
        }

        /// <summary>
        /// Collection bound to lv1 in Window_ContentRendered. It is null until then, so
        /// List_Refresh and folder navigation must not run earlier.
        /// </summary>
        private FolderData m_FolderItems = null;

        /// <summary>
        /// Templates for the "new file" menu entries, created only in mode 1 by MenuSet before
        /// menuAdd reads them.
        /// </summary>
        private wbFileNewItem m_FileItems = null;

        /// <summary>
        /// Gate for keyboard shortcuts. It is set true once the list is loaded and cleared while
        /// ExitProc shuts the window down or runCangePassword has the data area unmounted.
        /// </summary>
        private bool m_bDataUsed = false;

        /// <summary>
        /// Watcher supplied by the creator of the window. runCangePassword stops its events before
        /// unmounting and points it at the new mount root afterwards.
        /// </summary>
        private FileSystemWatcher _watcher;

        /// <summary>
        /// _btnUp, _btnClose and _menuPanel are set by TitleSet to the controls of the active mode,
        /// so later code can use them without checking the mode again.
        /// </summary>
        private Button _btnUp;

        private Button _btnClose;

        private Panel _menuPanel;

        [DllImport("wbWSDll1.dll", EntryPoint = "SHDeleteFile", CharSet = CharSet.Auto, SetLastError = true)]
        private static extern bool SHDeleteFile(string fileName);

        /// <summary>
        /// Keeps the content hidden until Window_ContentRendered. The drive goes through the
        /// dataFolder setter, so the up buttons and label are set at once. Dragging the title label
        /// moves the window.
        /// </summary>
        public Type2_Window_Main(string drive, FileSystemWatcher watcher)
        {
            InitializeComponent();
            _watcher = watcher;

            mainPanel.Visibility = System.Windows.Visibility.Hidden;
            dataFolder = drive;
            lblTitle.MouseLeftButtonDown += (s, e) =>
            {
                DragMove();
            };
            Title = CCommon.g_AppName;
        }

        private void Window_Loaded(object sender, RoutedEventArgs e)
        {
            // The timer is only configured here, and its Tick handler does nothing.
            _timer = new DispatcherTimer();
            _timer.Interval = new TimeSpan(0, 0, 0, 0, 1500);
            _timer.Tick += _timer_Tick;

            // The message hook needs a window handle, which exists by the time Loaded fires but
            // not in the constructor.
            HwndSource source = HwndSource.FromHwnd(new WindowInteropHelper(this).Handle);
            source.AddHook(WndProc);

            // TitleSet must run here, before Window_ContentRendered, because it assigns _menuPanel
            // and _btnClose, which that handler dereferences.
            TitleSet();
            info.Content = "";
            // Requests the Continuous, SystemRequired and DisplayRequired execution states through
            // CCommon for as long as this thread's setting stays in force.
            CCommon.SetThreadExecutionState(CCommon.ExecutionState.Continuous | CCommon.ExecutionState.SystemRequired | CCommon.ExecutionState.DisplayRequired);

            CCommon.SetProcessShutdownParameters(1008u, 0u);
        }

        private void Window_ContentRendered(object sender, EventArgs e)
        {
            // Turns on the active mode's menu and close button, then creates and binds the folder
            // data. List_Refresh loads dataFolder, m_bDataUsed turns on the shortcuts, and MenuSet
            // adjusts the menus to the mode.
            _menuPanel.IsEnabled = true;
            _btnClose.IsEnabled = true;
            mainPanel.Visibility = System.Windows.Visibility.Visible;

            m_FolderItems = new FolderData(CCommon.g_execMode);
            lv1.ItemsSource = m_FolderItems;
            List_Refresh();
            m_bDataUsed = true;

            MenuSet();
        }

        private void Window_Closing(object sender, CancelEventArgs e)
        {
        }

        private void Window_Closed(object sender, EventArgs e)
        {
            // A window with no owner just closes. Otherwise closing this window also closes its
            // owner, including after ExitProc has made the owner visible again.
            if (Owner == null)
            {
                return;
            }

            Owner.Close();
        }

        /// <summary>
        /// Observes raw window messages before WPF handles them. Setting handled keeps both WPF and
        /// the default window procedure from acting on a message, and every other message passes
        /// through unchanged.
        /// </summary>
        private IntPtr WndProc(IntPtr hwnd, int msg, IntPtr wParam, IntPtr lParam, ref bool handled)
        {
            switch (msg)
            {
                // Session-end, power and device-change messages fall through with no action, so
                // their default handling still happens.
                case (int)CCommon.WM.WM_QUERYENDSESSION:
                case (int)CCommon.WM.WM_ENDSESSION:
                    break;

                case (int)CCommon.WM.WM_POWERBROADCAST:
                case (int)CCommon.WM.WM_DEVICECHANGE:
                    break;

                // Message 0x0104 with wParam equal to the F4 virtual key is marked handled, so
                // that key combination has no effect on this window.
                case 0x0104:
                    if (wParam.ToInt32() == (int)CCommon.VK.F4)
                    {
                        handled = true;
                    }

                    break;

                // A system command whose wParam is 0xF060 is swallowed the same way. Other system
                // commands pass through.
                case (int)CCommon.WM.WM_SYSCOMMAND:
                    if (wParam.ToInt32() == 0xF060)
                    {
                        handled = true;
                    }

                    break;
            }

            // Returns zero for every message; only the handled flag decides whether processing
            // stops here.
            return IntPtr.Zero;
        }

        private void Window_KeyDown(object sender, KeyEventArgs e)
        {
            // Shortcuts are ignored until the list is loaded and while the data area is
            // unavailable. They call the commands with bExec true directly, skipping the enable
            // check that the menus use.
            if (m_bDataUsed == false)
            {
                return;
            }

            if (execMode == 1)
            {
                // In mode 1, Ctrl+C duplicates the selected file inside the current folder instead
                // of putting paths on the clipboard.
                if ((Keyboard.Modifiers & ModifierKeys.Control) == ModifierKeys.Control && e.Key == Key.C)
                {
                    List_SelectFileCopy(true);
                }
            }
            else
            {
                // In the other mode, Ctrl+V pastes, Ctrl+C copies paths to the clipboard and
                // Ctrl+A selects all.
                if ((Keyboard.Modifiers & ModifierKeys.Control) == ModifierKeys.Control)
                {
                    if (e.Key == Key.V)
                    {
                        List_SelectItemPaste(true);
                    }
                    else if (e.Key == Key.C)
                    {
                        List_SelectItemCopy(true);
                    }
                    else if (e.Key == Key.A)
                    {
                        List_AllSelectItem(true);
                    }
                }
            }
        }

        private void OnbtnClose(object sender, RoutedEventArgs e)
        {
            // Asks whether to exit, with No as the default button. In mode 1, CCommon.ProcessCheck
            // must also return true before ExitProc runs.
            string l_str = "";
            l_str += "終了しますか？";
            if (CCommon.wbMessageBox(this, l_str, CCommon.g_AppName, MessageBoxButton.YesNo, MessageBoxImage.Asterisk, MessageBoxResult.No) != MessageBoxResult.Yes)
            {
                return;
            }

            if (execMode == 1)
            {
                if (CCommon.ProcessCheck() == false)
                {
                    return;
                }
            }

            ExitProc();
        }

        private void OnUpFolder(object sender, RoutedEventArgs e)
        {
            // The up buttons are enabled only for paths longer than a drive root, so a parent
            // directory exists here. The setter runs before SetPath, so it scrolls the old list
            // and the new one is loaded with hide false.
            DirectoryInfo parent_path = Directory.GetParent(dataFolder);
            dataFolder = parent_path.FullName;
            m_FolderItems.SetPath(dataFolder, false);
        }

        private void ExitProc()
        {
            // With no owner, the window just closes.
            if (Owner == null)
            {
                Close();
            }
            else
            {
                // With an owner, the owner is shown and activated first. A notice then tells the
                // user not to pull out the USB memory until the removal-complete message appears.
                CCommon.debugMsg("親を見せる");
                Owner.Visibility = System.Windows.Visibility.Visible;
                Owner.Activate();
                string l_str = "";
                l_str += "「USBメモリの取り出し完了です。」メッセージが表示されるまで、";
                l_str += "USBメモリを抜かないでください。";
                CCommon.wbMessageBox(this, l_str, CCommon.g_AppName, MessageBoxButton.OK);

                // Turns off the menu, close button and shortcuts and hides the content before
                // closing, so nothing can be used during shutdown. Window_Closed then closes the
                // owner.
                if (_menuPanel != null)
                {
                    _menuPanel.IsEnabled = false;
                }

                mainPanel.Visibility = System.Windows.Visibility.Hidden;
                _btnClose.IsEnabled = false;
                m_bDataUsed = false;
                Close();
            }
        }

        public void ForceExit()
        {
        }

        private void TitleSet()
        {
            // Sets the title text, then picks one of two colour schemes; the two modes swap the
            // title-bar and window background colours. It shows one of each pair of overlapping
            // controls and records the visible pair in _menuPanel, _btnUp and _btnClose.
            lblTitle.Content = CCommon.g_AppTitle;
            if (execMode == 1)
            {
                lblTitle.Background = new System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 85, 209, 200));
                Background = new System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 121, 139, 197));
                status.Background = new System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 85, 209, 200));

                // Mode 1 shows the "1" set of menu panel, buttons and message and hides the "0"
                // set. Hidden keeps the hidden controls' layout space.
                menuPanel0.Visibility = System.Windows.Visibility.Hidden;
                menuPanel1.Visibility = System.Windows.Visibility.Visible;

                btnUp0.Visibility = System.Windows.Visibility.Hidden;
                btnUp1.Visibility = System.Windows.Visibility.Visible;
                btnClose0.Visibility = System.Windows.Visibility.Hidden;
                btnClose1.Visibility = System.Windows.Visibility.Visible;

                msg0.Visibility = System.Windows.Visibility.Hidden;
                msg1.Visibility = System.Windows.Visibility.Visible;

                Boolean bEnableImport = false;
                Boolean bShowExport = false;
                // Index 7 sets bEnableImport (import item enabled) and index 8 sets bShowExport
                // (export item visible). A string shorter than 9 characters leaves both false. The
                // export item is Hidden rather than Collapsed, so it keeps its space in the menu.
                if (CCommon.m_strRestrict.Length >= 9)
                {
                    if (CCommon.m_strRestrict[7] == '1')
                    {
                        bEnableImport = true;
                    }
                    if (CCommon.m_strRestrict[8] == '1')
                    {
                        bShowExport = true;
                    }
                }
                if (bEnableImport == false)
                {
                    Menu1_FileOptionA.IsEnabled = false;
                }
                if (bShowExport == false)
                {
                    Menu1_FileOptionB.Visibility = System.Windows.Visibility.Hidden;
                }
                lblFolder.Foreground = System.Windows.Media.Brushes.White;

                // Other code uses these references, so they must match the visible controls.
                // Window_ContentRendered and ExitProc depend on this assignment having happened.
                _menuPanel = menuPanel1;
                _btnUp = btnUp1;
                _btnClose = btnClose1;
                // In mode 1 the version label comes from CCommon.APP_Version1; the other mode uses
                // a fixed string.
                lblVersion.Content = CCommon.APP_Version1;
            }
            else
            {
                // The other mode reverses the colours of mode 1 and shows the "0" controls
                // instead.
                lblTitle.Background = new System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 121, 139, 197));
                Background = new System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 85, 209, 200));
                status.Background = new System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 121, 139, 197));

                menuPanel0.Visibility = System.Windows.Visibility.Visible;
                menuPanel1.Visibility = System.Windows.Visibility.Hidden;

                btnUp0.Visibility = System.Windows.Visibility.Visible;
                btnUp1.Visibility = System.Windows.Visibility.Hidden;
                btnClose0.Visibility = System.Windows.Visibility.Visible;
                btnClose1.Visibility = System.Windows.Visibility.Hidden;

                msg0.Visibility = System.Windows.Visibility.Visible;
                msg1.Visibility = System.Windows.Visibility.Hidden;
                lblFolder.Foreground = System.Windows.Media.Brushes.Black;

                _menuPanel = menuPanel0;
                _btnUp = btnUp0;
                _btnClose = btnClose0;
                lblVersion.Content = "Ver 7.1.1";
            }
        }

        private void _timer_Tick(object sender, EventArgs e)
        {
        }

        private void MenuSet()
        {
            // Mode 1 allows only one selected item and refuses drops. It builds the "new file"
            // menus from wbFileNewItem and then restyles the list's context menu items by name.
            if (execMode == 1)
            {
                lv1.SelectionMode = SelectionMode.Single;
                lv1.AllowDrop = false;

                m_FileItems = new wbFileNewItem();
                menuAdd();

                // Items are matched by Name, so an item whose name is not listed keeps its default
                // look and visibility.
                foreach (UIElement item in lv1.ContextMenu.Items)
                {
                    if (item is MenuItem)
                    {
                        MenuItem l_MenuItem = (MenuItem)item;
                        switch (l_MenuItem.Name)
                        {
                            case "Menu2_Open":
                                // This header means open or edit, with O as the access key,
                                // because in mode 1 opening can launch a file as well as enter a
                                // folder.
                                l_MenuItem.Header = "開く／編集(_O)";

                                l_MenuItem.Background = new System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 191, 200, 227));
                                break;

                            case "Menu2_New":
                                l_MenuItem.Background = new System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 191, 200, 227));
                                foreach (UIElement memu_item in l_MenuItem.Items)
                                {
                                    if (memu_item is MenuItem)
                                    {
                                        string name = ((MenuItem)memu_item).Name;
                                        switch (name)
                                        {
                                            case "Menu2_NewFolder":
                                                ((MenuItem)memu_item).Background = new System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 191, 200, 227));
                                                break;
                                        }
                                    }
                                }
                                break;

                            case "Menu2_FileCopy":
                                l_MenuItem.Background = new System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 191, 200, 227));
                                break;

                            case "Menu2_Copy":
                                // Clipboard copy and paste are hidden in mode 1; Hidden rather
                                // than Collapsed keeps their slots in the menu.
                                l_MenuItem.Visibility = System.Windows.Visibility.Hidden;
                                l_MenuItem.Background = new System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 191, 200, 227));
                                break;

                            case "Menu2_Paste":
                                l_MenuItem.Visibility = System.Windows.Visibility.Hidden;
                                l_MenuItem.Background = new System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 191, 200, 227));
                                break;

                            case "Menu2_Delete":
                                l_MenuItem.Background = new System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 191, 200, 227));
                                break;

                            case "Menu2_Renamen":
                                l_MenuItem.Background = new System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 191, 200, 227));
                                break;

                            case "Menu2_ViewUpdate":
                                l_MenuItem.Background = new System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 191, 200, 227));
                                break;
                        }
                    }
                }
            }
            else
            {
                // The other mode allows extended multi-selection and accepts dropped files. The
                // password option is enabled only when CCommon.m_bAllowMenteMenu is true.
                lv1.SelectionMode = SelectionMode.Extended;
                lv1.AllowDrop = true;

                Menu0_OptinPassword.IsEnabled = CCommon.m_bAllowMenteMenu;

                foreach (UIElement item in lv1.ContextMenu.Items)
                {
                    if (item is MenuItem)
                    {
                        MenuItem l_MenuItem = (MenuItem)item;
                        switch (l_MenuItem.Name)
                        {
                            case "Menu2_Open":
                                l_MenuItem.Header = "開く(_O)";
                                l_MenuItem.Background = new System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 155, 227, 222));

                                break;

                            case "Menu2_New":
                                l_MenuItem.Background = new System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 155, 227, 222));
                                foreach (UIElement memu_item in l_MenuItem.Items)
                                {
                                    if (memu_item is MenuItem)
                                    {
                                        string name = ((MenuItem)memu_item).Name;
                                        switch (name)
                                        {
                                            case "Menu2_NewFolder":
                                                ((MenuItem)memu_item).Background = new System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 155, 227, 222));
                                                break;
                                        }
                                    }
                                }
                                break;

                            case "Menu2_FileCopy":
                                // File duplication is hidden in this mode; copying goes through
                                // the clipboard and drag and drop instead.
                                l_MenuItem.Visibility = System.Windows.Visibility.Hidden;
                                l_MenuItem.Background = new System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 155, 227, 222));
                                break;

                            case "Menu2_Copy":
                                l_MenuItem.Background = new System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 155, 227, 222));
                                break;

                            case "Menu2_Paste":
                                l_MenuItem.Background = new System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 155, 227, 222));
                                break;

                            case "Menu2_Delete":
                                l_MenuItem.Background = new System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 155, 227, 222));
                                break;

                            case "Menu2_Renamen":
                                l_MenuItem.Background = new System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 155, 227, 222));
                                break;

                            case "Menu2_ViewUpdate":
                                l_MenuItem.Background = new System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 155, 227, 222));
                                break;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Must run after m_FileItems is created, because it loops over m_FileItems.m_Items;
        /// MenuSet does this in mode 1 only.
        /// </summary>
        private void menuAdd()
        {
            // Separates the template entries added below from the existing items of the main-menu
            // "new" submenu.
            Menu1_FileNew.Items.Add(new Separator());

            MenuItem l_newMenu = null;
            ContextMenu contextMenu = lv1.ContextMenu;
            // Finds the context menu's "Menu2_New" item by name and stops at the first match. If
            // none exists, templates go only to the main menu.
            foreach (UIElement element in contextMenu.Items)
            {
                if (element is MenuItem)
                {
                    MenuItem menuItem = ((MenuItem)element);
                    if (menuItem.Name == "Menu2_New")
                    {
                        l_newMenu = menuItem;
                        break;
                    }
                }
            }
            if (l_newMenu != null)
            {
                l_newMenu.Items.Add(new Separator());
                // The cast assumes the first child of Menu2_New is a MenuItem; any other element
                // there would throw. Its margin is tightened to match the template entries.
                MenuItem l_newFolderItem = (MenuItem)l_newMenu.Items[0];
                l_newFolderItem.Margin = new Thickness(0, -2, 0, -2);
            }
            // Two MenuItem objects are built per template because a WPF element can have only one
            // logical parent, so one instance cannot appear in both menus. Tag carries the
            // template for mi_Click.
            foreach (FileNewItem newItem in m_FileItems.m_Items)
            {
                MenuItem item = new MenuItem();

                item.Header = newItem._Name;
                item.Margin = new Thickness(0, -2, 0, -2);
                item.Padding = new Thickness(5, 10, 5, 10);
                item.Background = new System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 191, 200, 227));
                item.Tag = newItem;
                item.Click += mi_Click;
                Menu1_FileNew.Items.Add(item);
                if (l_newMenu != null)
                {
                    MenuItem item2 = new MenuItem();
                    item2.Header = newItem._Name;
                    item2.Margin = new Thickness(0, -2, 0, -2);
                    item2.Padding = new Thickness(5, 10, 5, 10);
                    item2.Background = new System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromArgb(255, 191, 200, 227));
                    item2.Tag = newItem;
                    item2.Click += mi_Click;
                    l_newMenu.Items.Add(item2);
                }
            }
        }

        private void mi_Click(object sender, RoutedEventArgs e)
        {
            if (sender is MenuItem)
            {
                FileNewItem fi = (FileNewItem)((MenuItem)sender).Tag;
                // CCommon.MakeNewFile creates the file from the template in dataFolder and returns
                // its name, or an empty string when nothing was made. Only a real name triggers a
                // refresh that scrolls to the new entry.
                string l_strName = CCommon.MakeNewFile(dataFolder, fi);
                if (l_strName != "")
                {
                    List_Refresh(false, l_strName);
                }
            }
        }

        private void menu0_File_Click(object sender, RoutedEventArgs e)
        {
            // Each top-level menu button toggles its attached ContextMenu: a click opens a closed
            // menu and closes an open one. The null check covers a click before the named element
            // exists.
            if (menu0_File == null)
            {
                return;
            }
            menu0_File.ContextMenu.IsOpen = (menu0_File.ContextMenu.IsOpen == false);
        }

        private void menu0_Edit_Click(object sender, RoutedEventArgs e)
        {
            if (menu0_Edit == null)
            {
                return;
            }
            menu0_Edit.ContextMenu.IsOpen = (menu0_Edit.ContextMenu.IsOpen == false);
        }

        private void menu0_Option_Click(object sender, RoutedEventArgs e)
        {
            if (menu0_Option == null)
            {
                return;
            }
            menu0_Option.ContextMenu.IsOpen = (menu0_Option.ContextMenu.IsOpen == false);
        }

        private void menu1_File_Click(object sender, RoutedEventArgs e)
        {
            if (menu1_File == null)
            {
                return;
            }
            menu1_File.ContextMenu.IsOpen = (menu1_File.ContextMenu.IsOpen == false);
        }

        private void menu1_Option_Click(object sender, RoutedEventArgs e)
        {
            if (menu1_Option == null)
            {
                return;
            }
            menu1_Option.ContextMenu.IsOpen = (menu1_Option.ContextMenu.IsOpen == false);
        }

        /// <summary>
        /// Loaded handlers call the matching List_* method with bExec false and use its answer as
        /// IsEnabled, so availability is rechecked each time the item loads.
        /// </summary>
        private void Menu_FileOpen_Loaded(object sender, RoutedEventArgs e)
        {
            ((MenuItem)sender).IsEnabled = List_SelectItemOpen();
        }

        private void Menu_FileOpen_Click(object sender, RoutedEventArgs e)
        {
            List_SelectItemOpen(true);
        }

        private void Menu_FileNewFolder_Loaded(object sender, RoutedEventArgs e)
        {
            ((MenuItem)sender).IsEnabled = List_NewFolder();
        }

        private void Menu_FileNewFolder_Click(object sender, RoutedEventArgs e)
        {
            List_NewFolder(true);
        }

        private void Menu_FileCopy_Loaded(object sender, RoutedEventArgs e)
        {
            ((MenuItem)sender).IsEnabled = List_SelectFileCopy();
        }

        private void Menu_FileCopy_Click(object sender, RoutedEventArgs e)
        {
            List_SelectFileCopy(true);
        }

        private void Menu_FileDelete_Loaded(object sender, RoutedEventArgs e)
        {
            ((MenuItem)sender).IsEnabled = List_SelectItemDelete();
        }

        private void Menu_FileDelete_Click(object sender, RoutedEventArgs e)
        {
            List_SelectItemDelete(true);
        }

        private void Menu_FileRenamen_Loaded(object sender, RoutedEventArgs e)
        {
            ((MenuItem)sender).IsEnabled = List_SelectItemRename();
        }

        private void Menu_FileRenamen_Click(object sender, RoutedEventArgs e)
        {
            List_SelectItemRename(true);
        }

        private void Menu_FileOptionA_Loaded(object sender, RoutedEventArgs e)
        {
        }

        private void Menu_FileOptionA_Click(object sender, RoutedEventArgs e)
        {
            // Option A opens the copy dialog in mode 1 with the current folder as its path.
            runOptionA();
        }

        private void Menu_FileOptionB_Loaded(object sender, RoutedEventArgs e)
        {
        }

        private void Menu_FileOptionB_Click(object sender, RoutedEventArgs e)
        {
            // Option B opens the same dialog in mode 0, rooted at the current drive.
            runOptionB();
        }

        private void Menu_EditCopy_Loaded(object sender, RoutedEventArgs e)
        {
            ((MenuItem)sender).IsEnabled = List_SelectItemCopy();
        }

        private void Menu_EditCopy_Click(object sender, RoutedEventArgs e)
        {
            List_SelectItemCopy(true);
        }

        private void Menu_EditPaste_Loaded(object sender, RoutedEventArgs e)
        {
            ((MenuItem)sender).IsEnabled = List_SelectItemPaste();
        }

        private void Menu_EditPaste_Click(object sender, RoutedEventArgs e)
        {
            List_SelectItemPaste(true);
        }

        private void Menu_EditSelect_Loaded(object sender, RoutedEventArgs e)
        {
            ((MenuItem)sender).IsEnabled = List_AllSelectItem();
        }

        private void Menu_EditSelect_Click(object sender, RoutedEventArgs e)
        {
            List_AllSelectItem(true);
        }

        private void Menu_EditUnSelect_Loaded(object sender, RoutedEventArgs e)
        {
            ((MenuItem)sender).IsEnabled = List_AllUnSelectItem();
        }

        private void Menu_EditUnSelect_Click(object sender, RoutedEventArgs e)
        {
            List_AllUnSelectItem(true);
        }

        private void Menu_EditSelectchange_Loaded(object sender, RoutedEventArgs e)
        {
            ((MenuItem)sender).IsEnabled = List_ChengeSelectItem();
        }

        private void Menu_EditSelectchange_Click(object sender, RoutedEventArgs e)
        {
            List_ChengeSelectItem(true);
        }

        private void Menu_ViewMemo_Loaded(object sender, RoutedEventArgs e)
        {
        }

        private void Menu_ViewMemo_Click(object sender, RoutedEventArgs e)
        {
            runMemo();
        }

        private void Menu_ViewUpdate_Loaded(object sender, RoutedEventArgs e)
        {
        }

        private void Menu_ViewUpdate_Click(object sender, RoutedEventArgs e)
        {
            // Only the left Ctrl key is tested. Holding it while choosing update passes true as
            // the hide argument of SetPath.
            bool hide = (Keyboard.GetKeyStates(Key.LeftCtrl) & KeyStates.Down) == KeyStates.Down;
            List_Refresh(hide);
        }

        private void Menu_OptinPassword_Click(object sender, RoutedEventArgs e)
        {
            runCangePassword();
        }

        /// <summary>
        /// Every List_* method follows one pattern: with bExec false it only reports whether the
        /// command applies to the current selection, and with true it performs the command. Here
        /// the enable check is exactly one selected item in mode 1, or one selected folder in the
        /// other mode.
        /// </summary>
        private bool List_SelectItemOpen(bool bExec = false)
        {
            if (bExec)
            {
                // SelectedItem is the first selected entry, or null when nothing is selected; in
                // that case nothing is opened.
                FileData selectedItem = (FileData)lv1.SelectedItem;
                if (selectedItem == null)
                {
                    return false;
                }
                if (selectedItem.IsDirectory)
                {
                    // Entering a folder loads it and then moves dataFolder, which scrolls to its
                    // first item.
                    m_FolderItems.SetPath(selectedItem.Path);
                    dataFolder = selectedItem.Path;
                }
                else if (execMode == 1)
                {
                    // CCommon.GetAppFile yields a command line for the file. An empty result means
                    // no association. A result equal to the path itself is launched as it stands,
                    // without substituting or appending anything.
                    string l_strFile = CCommon.GetAppFile(selectedItem.Path);
                    if (l_strFile != "")
                    {
                        if (l_strFile != selectedItem.Path)
                        {
                            // "%1" in the command is replaced by the file path. Otherwise the
                            // quoted path is appended, so "C:\Tools\ed.exe" becomes
                            // C:\Tools\ed.exe "E:\a.txt".
                            if (l_strFile.Contains("%1"))
                            {
                                l_strFile = l_strFile.Replace("%1", selectedItem.Path);
                            }
                            else
                            {
                                l_strFile = l_strFile + " \"" + selectedItem.Path + "\"";
                            }
                        }

                        string ExeFile = "";
                        // The executable name is cut at the first ".exe", ignoring case. For
                        // "\"C:\Tools\ed.exe\" x", the substring ends after ".exe", the quotes are
                        // trimmed and the name is "ed.exe". A match at index 0 or no match leaves
                        // it empty, which skips every restriction check.
                        int l_nLoc = l_strFile.IndexOf(".exe", StringComparison.OrdinalIgnoreCase);
                        if (l_nLoc > 0)
                        {
                            ExeFile = l_strFile.Substring(0, l_nLoc + 4);
                            ExeFile = System.IO.Path.GetFileName(ExeFile.Trim(new char[] { '"' }));
                        }
                        if (ExeFile.Length > 0)
                        {
                            // An allow list applies when restriction character 10 is '1' and the
                            // list is non-empty: only names in it (case-insensitive) may run. It
                            // takes precedence over the deny list.
                            if (CCommon.m_strRestrict.Length >= 11 && CCommon.m_strRestrict[10] == '1' && CCommon.m_strRestrictRun.Count > 0)
                            {
                                bool bFind = false;
                                foreach (string file in CCommon.m_strRestrictRun)
                                {
                                    if (string.Compare(ExeFile, file, true) == 0)
                                    {
                                        bFind = true;
                                        break;
                                    }
                                }
                                if (bFind == false)
                                {
                                    string strMsg = string.Format("管理者によりアプリケーション( {0} )の起動が制限されています。", System.IO.Path.GetFileNameWithoutExtension(ExeFile));
                                    MessageBox.Show(strMsg, CCommon.g_AppName, MessageBoxButton.OK, MessageBoxImage.Hand);
                                    return false;
                                }
                            }
                            else if (CCommon.m_strRestrict.Length >= 11 && CCommon.m_strRestrict[9] == '1' && CCommon.m_strDisallowRun.Count > 0)
                            {
                                // Otherwise, when restriction character 9 is '1' and the deny list
                                // is non-empty, any name found in it is refused. Both checks need
                                // the restriction string to be at least 11 characters long.
                                bool bFind = false;
                                foreach (string file in CCommon.m_strDisallowRun)
                                {
                                    if (string.Compare(ExeFile, file, true) == 0)
                                    {
                                        bFind = true;
                                        break;
                                    }
                                }
                                if (bFind == true)
                                {
                                    string strMsg = string.Format("管理者によりアプリケーション( {0} )の起動が制限されています。", System.IO.Path.GetFileNameWithoutExtension(ExeFile));
                                    MessageBox.Show(strMsg, CCommon.g_AppName, MessageBoxButton.OK, MessageBoxImage.Hand);
                                    return false;
                                }
                            }
                        }

                        // Reached when the name passed the checks or no executable name could be
                        // extracted.
                        CCommon.LaunchAsNormalUser(l_strFile);
                    }
                    else
                    {
                        // The message asks the user to associate the file extension with a desktop
                        // app.
                        string strMsg = "ファイルの拡張子を、デスクトップ アプリに関連付けしてください。";
                        MessageBox.Show(strMsg, CCommon.g_AppName, MessageBoxButton.OK, MessageBoxImage.Asterisk);
                    }
                }
                // True after any action that was not refused, including a file in the other mode,
                // where nothing happens.
                return true;
            }
            if (execMode == 1)
            {
                return lv1.SelectedItems.Count == 1;
            }

            bool bDerectory = false;
            if (lv1.SelectedItems.Count == 1)
            {
                foreach (FileData data in lv1.SelectedItems)
                {
                    if (data.IsDirectory)
                    {
                        bDerectory = true;
                        break;
                    }
                }
            }

            return bDerectory;
        }

        private bool List_NewFolder(bool bExec = false)
        {
            if (bExec)
            {
                // The first candidate is "<folder>\新しいフォルダー". If that exists, "(1)" through "(99)"
                // are tried; when the base name and "(1)" are taken, the result is "(2)".
                string l_strFolder = string.Format("{0}\\新しいフォルダー", dataFolder);
                if (Directory.Exists(l_strFolder))
                {
                    for (int l_nLoop = 1; l_nLoop < 100; l_nLoop++)
                    {
                        l_strFolder = string.Format("{0}\\新しいフォルダー({1})", dataFolder, l_nLoop);
                        if (Directory.Exists(l_strFolder) == false)
                            break;
                    }
                }

                // If all 99 numbered names exist, the last candidate still exists, so no folder is
                // created and false is returned.
                if (Directory.Exists(l_strFolder) == false)
                {
                    try
                    {
                        Directory.CreateDirectory(l_strFolder);
                        // The refresh scrolls to the new folder by name.
                        List_Refresh(false, Path.GetFileName(l_strFolder));
                    }
                    catch (Exception ex)
                    {
                        MessageBox.Show(ex.Message, "CreateDirectory");
                        return false;
                    }
                    // Returns true once a free name was found and the folder was created.
                    return true;
                }
                return false;
            }
            return true;
        }

        /// <summary>
        /// Duplicates each selected file (not folder) inside the current folder. The enable check
        /// requires exactly one selected item that is a file.
        /// </summary>
        private bool List_SelectFileCopy(bool bExec = false)
        {
            if (bExec)
            {
                bool bRefresh = false;
                foreach (FileData data in lv1.SelectedItems)
                {
                    if (data.IsDirectory == false)
                    {
                        string l_strFile_New;
                        string l_strFile_Name = Path.GetFileNameWithoutExtension(data.Path);
                        string l_strFile_ex = Path.GetExtension(data.Path);

                        // "report.txt" becomes "report - コピー.txt". If that exists, "report -
                        // コピー(1).txt", "(2)" and so on are tried.
                        l_strFile_New = string.Format("{0}\\{1} - コピー{2}", dataFolder, l_strFile_Name, l_strFile_ex);
                        if (File.Exists(l_strFile_New))
                        {
                            int l_nLoop;
                            // The search stops at 999. If every number is taken, the "(999)" name
                            // is kept and CopyFile is given a target that already exists.
                            for (l_nLoop = 1; l_nLoop < 1000; l_nLoop++)
                            {
                                l_strFile_New = string.Format("{0}\\{1} - コピー({2}){3}", dataFolder, l_strFile_Name, l_nLoop, l_strFile_ex);
                                if (File.Exists(l_strFile_New) == false)
                                    break;
                            }
                        }
                        try
                        {
                            // AllDialogs shows the system progress and conflict dialogs. Because
                            // of ThrowException, a user cancel raises an exception that is
                            // swallowed like any other failure, so that file is simply skipped.
                            Microsoft.VisualBasic.FileIO.FileSystem.CopyFile(data.Path, l_strFile_New, Microsoft.VisualBasic.FileIO.UIOption.AllDialogs, Microsoft.VisualBasic.FileIO.UICancelOption.ThrowException);

                            bRefresh = true;
                        }
                        catch
                        {
                        }
                    }
                }
                // Refreshes once, and only if at least one copy succeeded; the return value tells
                // the caller the same.
                if (bRefresh)
                {
                    List_Refresh();
                }
                return bRefresh;
            }

            bool bFile = false;
            if (lv1.SelectedItems.Count == 1)
            {
                foreach (FileData data in lv1.SelectedItems)
                {
                    if (data.IsDirectory == false)
                    {
                        bFile = true;
                        break;
                    }
                }
            }

            return bFile;
        }

        private bool List_SelectItemDelete(bool bExec = false)
        {
            if (bExec)
            {
                // Asks about each selected item separately with No as the default; answering No
                // skips only that item.
                bool bDel = false;
                foreach (FileData data in lv1.SelectedItems)
                {
                    string strMsg = string.Format("{0} を削除します。", data.Path);
                    MessageBoxResult result = CCommon.wbMessageBox(this, strMsg, "確認", MessageBoxButton.YesNo, MessageBoxImage.Asterisk, MessageBoxResult.No);
                    if (result == MessageBoxResult.Yes)
                    {
                        if (data.IsDirectory)
                        {
                            try
                            {
                                // A folder is removed together with all its contents. Errors are
                                // shown per item and do not stop the loop.
                                Microsoft.VisualBasic.FileIO.FileSystem.DeleteDirectory(data.Path, Microsoft.VisualBasic.FileIO.DeleteDirectoryOption.DeleteAllContents);
                                bDel = true;
                            }
                            catch (Exception ex)
                            {
                                MessageBox.Show(ex.Message, "DeleteDirectory");
                            }
                        }
                        else
                        {
                            try
                            {
                                Microsoft.VisualBasic.FileIO.FileSystem.DeleteFile(data.Path);
                                bDel = true;
                            }
                            catch (Exception ex)
                            {
                                MessageBox.Show(ex.Message, "DeleteFile");
                            }
                        }
                    }
                }
                // The list reloads once after the loop, not per item, so it is not reloaded while
                // SelectedItems is still being enumerated.
                if (bDel)
                {
                    List_Refresh();
                }
                return bDel;
            }
            // Deletion is offered whenever anything is selected.
            return lv1.SelectedItems.Count > 0;
        }

        private bool List_SelectItemRename(bool bExec = false)
        {
            if (bExec)
            {
                FileData selectedItem = (FileData)lv1.SelectedItem;
                if (selectedItem == null)
                {
                    return false;
                }

                string strFolder = Path.GetDirectoryName(selectedItem.Path);
                string strFileName = Path.GetFileName(selectedItem.Path);

                // The rename dialog gets the parent folder, the current name and whether the item
                // is a folder. After success its _newName is used to scroll to the renamed entry.
                Type2_Window_Rename dlg = new Type2_Window_Rename(strFolder, strFileName, selectedItem.IsDirectory);
                dlg.Owner = this;
                bool? dlgresult = dlg.ShowDialog();
                if (dlgresult == true)
                {
                    List_Refresh(false, dlg._newName);
                    return true;
                }
                return false;
            }
            // Renaming is offered only for exactly one selected item.
            return lv1.SelectedItems.Count == 1;
        }

        private bool List_SelectItemCopy(bool bExec = false)
        {
            if (bExec)
            {
                if (lv1.SelectedItems.Count == 0)
                {
                    return false;
                }

                // Copies the full paths of all selected items to the clipboard as a file drop
                // list, which other programs can paste as files.
                System.Collections.Specialized.StringCollection data = new System.Collections.Specialized.StringCollection();
                foreach (FileData file in lv1.SelectedItems)
                {
                    data.Add(file.Path);
                }

                Clipboard.SetFileDropList(data);

                return true;
            }

            return lv1.SelectedItems.Count > 0;
        }

        private bool List_SelectItemPaste(bool bExec = false)
        {
            if (bExec)
            {
                string strName = "";
                // Pastes each clipboard path into the current folder under its own file name.
                System.Collections.Specialized.StringCollection data = Clipboard.GetFileDropList();
                foreach (string item in data)
                {
                    // The first three characters, a drive root such as "E:\", are compared without
                    // regard to case. Items on the same drive as dataFolder are skipped: with
                    // "E:\Work", "e:\a.txt" is ignored and "C:\x.txt" is copied to
                    // "E:\Work\x.txt".
                    if (string.Compare(item, 0, dataFolder, 0, 3, true) != 0)
                    {
                        string dest = System.IO.Path.Combine(dataFolder, Path.GetFileName(item));
                        FileInfo fileAttr = new FileInfo(item);
                        // FileInfo on a folder path still reports the Directory attribute, which
                        // chooses between CopyDirectory and CopyFile.
                        if ((fileAttr.Attributes & FileAttributes.Directory) == FileAttributes.Directory)
                        {
                            try
                            {
                                Microsoft.VisualBasic.FileIO.FileSystem.CopyDirectory(item, dest, Microsoft.VisualBasic.FileIO.UIOption.AllDialogs, Microsoft.VisualBasic.FileIO.UICancelOption.ThrowException);
                                strName = Path.GetFileName(dest);
                            }
                            catch
                            {
                            }
                        }
                        else
                        {
                            try
                            {
                                Microsoft.VisualBasic.FileIO.FileSystem.CopyFile(item, dest, Microsoft.VisualBasic.FileIO.UIOption.AllDialogs, Microsoft.VisualBasic.FileIO.UICancelOption.ThrowException);
                                strName = Path.GetFileName(dest);
                            }
                            catch
                            {
                            }
                        }
                    }
                }
                // strName holds the name of the last item copied successfully. The refresh scrolls
                // to it, and with no success there is no refresh.
                if (strName != "")
                {
                    List_Refresh(false, strName);
                }

                // The clipboard is cleared whether or not anything was copied, so a second paste
                // finds nothing.
                Clipboard.Clear();

                return true;
            }

            // Paste is offered only when at least one clipboard path is on a different drive than
            // dataFolder, using the same three-character test.
            if (Clipboard.GetFileDropList().Count == 0)
            {
                return false;
            }
            System.Collections.Specialized.StringCollection l_Data = Clipboard.GetFileDropList();
            foreach (string item in l_Data)
            {
                if (string.Compare(item, 0, dataFolder, 0, 3, true) != 0)
                {
                    return true;
                }
            }
            return false;
        }

        private bool List_AllSelectItem(bool bExec = false)
        {
            if (bExec)
            {
                // Select all and unselect all are always offered; lv1 applies them to every item.
                lv1.SelectAll();
            }
            return true;
        }

        private bool List_AllUnSelectItem(bool bExec = false)
        {
            if (bExec)
            {
                lv1.UnselectAll();
            }
            return true;
        }

        private bool List_ChengeSelectItem(bool bExec = false)
        {
            if (bExec)
            {
                // The current selection is copied first, because Clear empties SelectedItems and
                // the old selection would otherwise be lost.
                var selected = new List<FileData>();
                foreach (FileData data in lv1.SelectedItems)
                {
                    selected.Add(data);
                }
                lv1.SelectedItems.Clear();

                foreach (FileData data in lv1.Items)
                {
                    // Every item that was not selected becomes selected, which inverts the
                    // selection. Contains relies on how FileData compares for equality.
                    if (selected.Contains(data) == false)
                    {
                        lv1.SelectedItems.Add(data);
                    }
                }
            }
            return true;
        }

        private void List_Refresh(bool hide = false, string name = "")
        {
            // Reloads dataFolder into the bound collection; hide is passed through to SetPath.
            m_FolderItems.SetPath(dataFolder, hide);

            try
            {
                DriveInfo drive = new DriveInfo(dataFolder);
                // Free and total space are shown in MB by integer division: 16,000,000,000 free
                // bytes becomes 15258 MB. If DriveInfo fails, the label keeps its previous text.
                info.Content = string.Format("ディスク空き容量：{0} / {1} MB", drive.AvailableFreeSpace / 1024 / 1024, drive.TotalSize / 1024 / 1024);
            }
            catch
            {
            }

            if (lv1.Items.Count > 0)
            {
                object item = null;
                // With no name, the list scrolls to the first item. Otherwise it scrolls to the
                // first item whose Name equals the name exactly, case included. If none matches,
                // there is no scroll.
                if (name == "")
                {
                    item = lv1.Items.GetItemAt(0);
                }
                else
                {
                    foreach (FileData data in lv1.Items)
                    {
                        if (data.Name == name)
                        {
                            item = data;
                            break;
                        }
                    }
                }

                if (item != null)
                {
                    lv1.ScrollIntoView(item);
                }
            }
        }

        private void runOptionA()
        {
            Type2_Window_FileCopy dlg = new Type2_Window_FileCopy()
            {
                Mode = 1,
                Path = dataFolder,
                Owner = this
            };
            bool? dlgresult = dlg.ShowDialog();
            if (dlgresult == true)
            {
                List_Refresh();
            }
        }

        /// <summary>
        /// Substring(0, 3) cuts dataFolder to its drive root, so "E:\Docs" passes "E:\".
        /// </summary>
        private void runOptionB()
        {
            Type2_Window_FileCopy dlg = new Type2_Window_FileCopy()
            {
                Mode = 0,
                Path = dataFolder.Substring(0, 3),
                Owner = this
            };
            bool? dlgresult = dlg.ShowDialog();
            if (dlgresult == true)
            {
                List_Refresh();
            }
        }

        private void runMemo()
        {
            // Opens the notes dialog modally; its result is ignored.
            Type2_Window_Notes dlg = new Type2_Window_Notes
            {
                Owner = this
            };
            dlg.ShowDialog();
        }

        private async void runCangePassword()
        {
            // Asks for confirmation first. It then turns off shortcuts, the menu and the close
            // button and hides the list, so nothing touches the data area while it is unmounted.
            string strMsg = "パスワードを変更しますか?";
            if (CCommon.wbMessageBox(this, strMsg, CCommon.g_AppName, MessageBoxButton.YesNo) == MessageBoxResult.Yes)
            {
                m_bDataUsed = false;
                _menuPanel.IsEnabled = false;
                _btnClose.IsEnabled = false;
                mainPanel.Visibility = System.Windows.Visibility.Hidden;
                // Moves dataFolder to the drive root, "E:\Docs" to "E:\", which also disables the
                // up buttons.
                dataFolder = dataFolder.Substring(0, 3);
                // Stopping the watcher and unmounting run on a worker thread, so the UI thread is
                // not blocked. The await returns to the UI thread before the dialog is created.
                await Task.Run(() =>
                {
                    CCommon.debugMsg("dd-1");
                    CCommon.g_log.Print((int)CCommon.CLogWrite.LogKind.Normal, "  runCangePassword [ログの停止]");
                    _watcher.EnableRaisingEvents = false;
                    CCommon.debugMsg("dd-2");
                    CCommon.g_log.Print((int)CCommon.CLogWrite.LogKind.Normal, "  runCangePassword [データ領域開放]");
                    CCommon.g_CryptFile.Unmount();
                });

                // The password dialog is expected to remount the data area; a true result means it
                // succeeded.
                Type2_Window_Password0 dlg = new Type2_Window_Password0(true);
                dlg.Owner = this;
                bool? dlgresult = dlg.ShowDialog();
                if (dlgresult == true)
                {
                    mainPanel.Visibility = System.Windows.Visibility.Visible;
                    _menuPanel.IsEnabled = true;
                    _btnClose.IsEnabled = true;
                    // Restores the UI and points dataFolder at the new mount location. The watcher
                    // path becomes its first three characters, the drive root, before events are
                    // turned back on and the list reloads.
                    dataFolder = CCommon.g_CryptFile.MountDrive;
                    _watcher.Path = CCommon.g_CryptFile.MountDrive.Substring(0,3);
                    _watcher.EnableRaisingEvents = true;
                    m_bDataUsed = true;
                    List_Refresh();
                }
                else
                {
                    // On failure only the close button is turned back on. The list stays hidden
                    // and m_bDataUsed stays false, so shortcuts remain off.
                    CCommon.wbMessageBox(this, "システム異常です。\r\nアプリを終了し、パソコンを再起動してください。", CCommon.g_AppName, MessageBoxButton.OK);
                    _btnClose.IsEnabled = true;
                }
            }
        }

        private void ListViewItem_MouseDoubleClick(object sender, MouseButtonEventArgs e)
        {
            // A double-click runs the same open command as the menu, with no enable check first.
            List_SelectItemOpen(true);
        }

        private void lv1_Drop(object sender, System.Windows.DragEventArgs e)
        {
            // Copies dropped files and folders into the current folder. Items from the same drive
            // as dataFolder are skipped, as in paste.
            if (e.Data.GetDataPresent(System.Windows.DataFormats.FileDrop))
            {
                bool bCopy = false;
                string[] data = (string[])e.Data.GetData(System.Windows.DataFormats.FileDrop, false);
                foreach (string item in data)
                {
                    if (string.Compare(item, 0, dataFolder, 0, 3, true) != 0)
                    {
                        // A wait cursor is shown while each item is copied and reset after it, so
                        // it stays only during that item's copy.
                        Cursor = System.Windows.Input.Cursors.Wait;
                        string dest = System.IO.Path.Combine(dataFolder, Path.GetFileName(item));
                        FileInfo fileAttr = new FileInfo(item);
                        if ((fileAttr.Attributes & FileAttributes.Directory) == FileAttributes.Directory)
                        {
                            try
                            {
                                Microsoft.VisualBasic.FileIO.FileSystem.CopyDirectory(item, dest, Microsoft.VisualBasic.FileIO.UIOption.AllDialogs, Microsoft.VisualBasic.FileIO.UICancelOption.ThrowException);
                                bCopy = true;
                            }
                            catch
                            {
                            }
                        }
                        else
                        {
                            try
                            {
                                Microsoft.VisualBasic.FileIO.FileSystem.CopyFile(item, dest, Microsoft.VisualBasic.FileIO.UIOption.AllDialogs, Microsoft.VisualBasic.FileIO.UICancelOption.ThrowException);
                                bCopy = true;
                            }
                            catch
                            {
                            }
                        }
                        Cursor = null;
                    }
                }

                // Refreshes only if at least one item was copied; cancels and errors are swallowed
                // silently.
                if (bCopy)
                {
                    List_Refresh();
                }
            }
        }

        private void lv1_PreviewDragOver(object sender, System.Windows.DragEventArgs e)
        {
            // Refuses the whole drop if any dragged path is on the same drive as dataFolder, which
            // also covers dragging this list onto itself. Otherwise it offers Copy.
            if (e.Data.GetDataPresent(System.Windows.DataFormats.FileDrop))
            {
                Boolean bAllow = true;
                string[] data = (string[])e.Data.GetData(System.Windows.DataFormats.FileDrop, false);
                foreach (string item in data)
                {
                    if (string.Compare(item, 0, dataFolder, 0, 3, true) == 0)
                    {
                        bAllow = false;
                        break;
                    }
                }

                if (bAllow)
                {
                    e.Effects = System.Windows.DragDropEffects.Copy;
                }
                else
                {
                    e.Effects = System.Windows.DragDropEffects.None;
                }
            }
            // Marked handled in every case, so lv1's own drag-over handling does not replace the
            // effect chosen here.
            e.Handled = true;
        }

        private void ListViewItem_MouseMove(object sender, System.Windows.Input.MouseEventArgs e)
        {
            // マウスの左ボタンが押されているか
            if (e.LeftButton == System.Windows.Input.MouseButtonState.Pressed)
            {
                // Starts a drag of the selected items' full paths as a file drop while the left
                // button is held over an item.
                if (lv1.SelectedItems.Count == 0)
                {
                    return;
                }

                List<string> selectedItems = new List<string>();
                foreach (FileData data in lv1.SelectedItems)
                {
                    selectedItems.Add(data.Path);
                }
                string[] strName = selectedItems.ToArray();

                var dd = new DataObject(System.Windows.DataFormats.FileDrop, strName);
                // DoDragDrop blocks until the drop ends and returns the effect the target chose.
                // Only a Move result triggers a refresh, since the items may have left this
                // folder.
                var de = DragDrop.DoDragDrop(lv1, dd, System.Windows.DragDropEffects.Copy | System.Windows.DragDropEffects.Move);
                if (de == System.Windows.DragDropEffects.Move)
                {
                    List_Refresh();
                }
                e.Handled = true;
            }
        }
    }
}

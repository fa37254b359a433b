/*
 * Start window that shows launch warnings, colouring a tablet-mode line and a power line red when
 * each condition applies. Cancel then hands off to the control window, first showing a modal notes
 * dialog when the execution mode and a registry flag call for it.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using Microsoft.Win32;

namespace belneNo {
	/// <summary>
	/// Start_Window.xaml の相互作用ロジック
	/// </summary>
	public partial class Start_Window : Window {
		public Start_Window() {
			this.InitializeComponent();
			this.lblTitle.MouseLeftButtonDown += (param0, param1) => { DragMove(); };
			this.Title = CCommon.g_AppName;
		}

		void Window_ContentRendered(Object sender, EventArgs e) {
			this.lblTitle.Content = CCommon.g_AppName;
			try {
				// A missing key or value makes GetValue return null, and the int cast then throws,
				// so the catch falls back to gray.
				int iRetVal = (int)Microsoft.Win32.Registry.GetValue(@"HKEY_CURRENT_USER\SOFTWARE\Microsoft\Windows\CurrentVersion\ImmersiveShell", "TabletMode", 0);
				if (iRetVal == 1) {
					this.lbMsg1.Foreground = Brushes.Red;
				} else {
					this.lbMsg1.Foreground = Brushes.Gray;
				}
			} catch {
				this.lbMsg1.Foreground = Brushes.Gray;
			}
			// Any status other than Online, such as battery or unknown, shows in red.
			if (SystemParameters.PowerLineStatus == PowerLineStatus.Online) {
				this.lbMsg2.Foreground = Brushes.Gray;
			} else {
				this.lbMsg2.Foreground = Brushes.Red;
			}
			this.lbMsg3.Content = string.Format("\u3000・「{0}」用USBメモリ以外の", CCommon.g_AppName);
			this.lbMsg3.Visibility = (CCommon.g_execMode == 1) ? Visibility.Collapsed : Visibility.Visible;
			this.Activate();
		}

		void OnType2() {
			if (CCommon.g_execMode != 0) {
				string strRegKey = string.Format(@"HKEY_CURRENT_USER\{0}", @"SOFTWARE\ZalveBex\wbWorkSS\wbUSBSys");
				// A missing value reads as 0, so the notes dialog appears unless NoShowMemo is set
				// to a nonzero value.
				int iRetVal = (int)(Microsoft.Win32.Registry.GetValue(strRegKey, "NoShowMemo", 0) ?? 0);
				if (iRetVal == 0) {
					var dialog = new Type2_Window_Notes() { Owner = this };
					dialog.ShowDialog();
				}
			} {
				var dialog = new Type2_Window_Control() { };
				dialog.Show();
				this.Close();
			}
		}

		void OnCancel(Object sender, RoutedEventArgs e) {
			this.OnType2();
		}
	}
}

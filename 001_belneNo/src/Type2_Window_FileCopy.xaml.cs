/*
 * Copies user-selected files between the folder given in Path and a wbUSB folder under the user's
 * Documents folder, with Mode choosing the direction. Window_Loaded fixes the source and
 * destination and makes the source the tree's root. Picking a tree node lists its files and
 * changes the source folder, and OnGo copies the selected files on background tasks. Whether any
 * copy succeeded is returned through DialogResult on close, and the window refuses to close while
 * a copy runs.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;
using Microsoft.VisualBasic.FileIO;

namespace belneNo {
	/// <summary>
	/// Type2_Window_FileCopy.xaml の相互作用ロジック
	/// </summary>
	public partial class Type2_Window_FileCopy : Window {
		private bool m_running;
		/// <summary>
		/// Set once any file copies successfully, and becomes the DialogResult on close.
		/// </summary>
		private bool m_Change;
		public int Mode { get; set;}
		public string Path { get; set;}

		private string rootPath { get; set;}

		List<string> m_rootPaths = new List<String>();

		public IEnumerable<TreeNode> TreeContent {
			get {
				// Builds new TreeNode objects on every read, one per entry in m_rootPaths.
				return this.m_rootPaths.Select(d => new TreeNode(d));
			}
		}

		#region ウィンドウメソッド
		public Type2_Window_FileCopy() {
			this.InitializeComponent();
		}

		void Window_Loaded(Object sender, RoutedEventArgs e) {
			string strUsbPath = string.Format(@"{0}\wbUSB", Environment.GetFolderPath(Environment.SpecialFolder.Personal));
			if (!Directory.Exists(strUsbPath)) {
				Directory.CreateDirectory(strUsbPath);
			}
			// Mode 1 copies out of wbUSB into Path, and any other value copies from Path into
			// wbUSB.
			if (Mode == 1) {
				this.tbFrom.Text = strUsbPath;
				this.tbTo.Text = this.Path;
			} else {
				this.tbFrom.Text = this.Path;
				this.tbTo.Text = strUsbPath;
			}
			this.rootPath = this.tbFrom.Text;
			this.m_rootPaths.Add(this.rootPath);
			this.DataContext = this;
			this.btnGo.IsEnabled = false;
			this.progbar.Visibility = Visibility.Hidden;
		}

		void Window_ContentRendered(Object sender, EventArgs e) {
		}

		void Window_Closing(Object sender, CancelEventArgs e) {
			if (this.m_running) {
				e.Cancel = true; // ファイル操作が終了するまではウィンドをｘが閉じれないように
			}
			this.DialogResult = this.m_Change;
		}
		#endregion

		#region コントロールメソッド
		private void tv_SelectedItemChanged(object sender, RoutedPropertyChangedEventArgs<object> e) {
			TreeNode ti = (TreeNode)this.tv.SelectedItem;
			if (ti is null) {
				return;
			}
			List<string> ilist = new List<string>();
			try {
				foreach (string strItem in System.IO.Directory.GetFiles(ti.di.FullName)) {
					ilist.Add(System.IO.Path.GetFileName(strItem));
				}
			} catch (Exception ex) {
				MessageBox.Show(ex.Message, "GetFiles");
			}
			this.lb.ItemsSource = ilist;
			// Only the source follows the tree selection, and the destination stays fixed.
			this.tbFrom.Text = ti.di.FullName;
		}

		private void lb_SelectionChanged(object sender, SelectionChangedEventArgs e) {
			this.btnGo.IsEnabled = (this.lb.SelectedItems.Count > 0);
		}

		private async void OnGo(Object sender, RoutedEventArgs e) {
			List<string> files = new List<string>();
			this.m_running = true;
			this.progbar.Visibility = Visibility.Visible;
			this.gb1.IsEnabled = false;
			this.btnGo.IsEnabled = false;
			this.progbar.Value = 0;
			this.progbar.Maximum = this.lb.SelectedItems.Count;
			foreach (string strItem in this.lb.SelectedItems) {
				string strFrom = string.Format(@"{0}\{1}", this.tbFrom.Text, strItem);
				string strTo = string.Format(@"{0}\{1}", this.tbTo.Text, strItem);
				// The bar advances before each copy starts, so it reaches its maximum while the
				// last file is still copying.
				this.progbar.Value += 1;
				// Copies one file at a time; a cancel in the copy dialog or any other error is
				// caught and counted as a failure.
				if (await Task.Run(() => {
					try {
						FileSystem.CopyFile(strFrom, strTo, UIOption.AllDialogs, UICancelOption.ThrowException);
						return true;
					} catch {
					}
					return false;
				})) {
					files.Add(strItem);
					this.m_Change = true;
				}
			}
			// Successful files are deselected after the loop, because the loop enumerates
			// SelectedItems. Failed files stay selected for a retry.
			foreach (string strItem in files) {
				this.lb.SelectedItems.Remove(strItem);
			}
			this.progbar.Visibility = Visibility.Hidden;
			this.gb1.IsEnabled = true;
			this.btnGo.IsEnabled = (this.lb.SelectedItems.Count > 0);
			CCommon.wbMessageBox(this, "ファイルのコピーを終了しました。", CCommon.g_AppName, MessageBoxButton.OK);
			this.m_running = false;
		}

		#endregion

		private void OnAllSelect(object sender, RoutedEventArgs e) {
			this.lb.SelectAll();
		}

		private void OnAllUnselect(object sender, RoutedEventArgs e) {
			this.lb.UnselectAll();
		}

	}
}

/*
 * Base window for password dialogs that runs its steps through the shared CCommon objects: free
 * space check, mount, password change, format and a count log. Each step returns true or false and
 * logs OK or NG at type 0 through CCommon.g_log. Window_Loaded hooks the window procedure so that
 * F4 as a system key and one system command are swallowed.
 */
using System;
using System.IO;
using System.Windows;
using System.Windows.Threading;
using System.Windows.Interop;

using Microsoft.Win32;


namespace belneNo
{
	public class ccPassword : Window
	{
		public DispatcherTimer _Timer1;

		public string	m_strPassword = "";
		public string	m_strNewPassword = "";
		public int	m_Count = 0;

		public bool pwChenge { get; set; }

		//------------------------------
		//	プロパティ
		//------------------------------
		public int mode { get; set; }

		//---------------------------------
		//	ロード
		//---------------------------------
		protected void Window_Loaded(object sender, RoutedEventArgs e)
		{
			// The hook needs the window handle, so it must run once the window has one.
			var hwndSource = HwndSource.FromHwnd(new WindowInteropHelper(this).Handle);
			hwndSource.AddHook(WndProc);
		}

		//-------------------------
		// ウィンドウプロシージャ
		//-------------------------
		private IntPtr WndProc(IntPtr hwnd, int msg, IntPtr wParam, IntPtr lParam, ref bool handled)
		{
			switch(msg)
			{
				case 0x0104: // WM_SYSKEYDOWN
					// Marking F4 as handled keeps the default window processing from acting on it.
					if (wParam.ToInt32() == (int)CCommon.VK.F4) handled = true;
					break;
				case (int)CCommon.WM.WM_SYSCOMMAND:
					// Only wParam 0xF060 is blocked; other system commands pass through.
					if (wParam.ToInt32() == 0xF060) handled =  true;
					break;
				default:
					break;
			}

			// Messages not marked handled go on to normal processing.
			return IntPtr.Zero;
		}

		//------------------------------
		//	メモリチェック
		//------------------------------
		public bool MemoryCheck()
		{
			DriveInfo dInfo;
			try {
				// The first three characters of g_codeFile are used as the drive root; a shorter
				// string throws and ends in the catch.
				dInfo = new DriveInfo(CCommon.g_codeFile.Substring(0, 3));
				CCommon.g_log.Print(0, "  MemoryCheck [{0}]" , dInfo.TotalFreeSpace.ToString());

				Int64 lMaxSize = 0x100000000;	// 4G
				Int64 lMinSize =   0x100000;	// 1M
				// Free space from 1 MB up to 4 GB inclusive is accepted; for example, 5 GB free
				// fails the upper bound and shows a message.
				if ( dInfo.TotalFreeSpace > lMaxSize || dInfo.TotalFreeSpace < lMinSize)
				{
					CCommon.wbMessageBox(this, "データ領域のサイズが適切でありません。", CCommon.g_AppName, MessageBoxButton.OK);
					return false;
				}
			} catch {
				CCommon.wbMessageBox(this, "ディスク空き容量が取得できません。" , CCommon.g_AppName, MessageBoxButton.OK);
				return false;
			}
			return true;
		}

		//------------------------------
		//	マウント実行
		//------------------------------
		public bool MountProc()
		{
			bool ret = false;

			// Mode 1 mounts with MountX and other modes with Mount, both using the stored
			// password.
			if (CCommon.g_execMode == 1)
				ret = CCommon.g_CryptFile.MountX(m_strPassword);
			else
				ret = CCommon.g_CryptFile.Mount(m_strPassword);

			if (ret == true)
				CCommon.g_log.Print(0, "  MountProc [OK]" );
			else
				CCommon.g_log.Print(0, "  MountProc [NG]" );

			return ret;
		}
		public bool MountProc2()
		{
			bool ret = CCommon.g_CryptFile.Mount();
			if (ret == true)
				CCommon.g_log.Print(0, "  MountProc2 [OK]" );
			else
				CCommon.g_log.Print(0, "  MountProc2 [NG]" );

			return ret;
		}

		//------------------------------
		//	パスワード変更
		//------------------------------
		public bool PWCangeProc()
		{
			CCommon.g_log.Print(0, "  PWCangeProc [パスワード変更]" );

			if (CCommon.g_CryptFile.PWChange(m_strNewPassword) == false)
			{
				CCommon.g_log.Print(0, "  PWCangeProc PWChange [NG]" );
				return false;
			}
			CCommon.g_log.Print(0, "  PWCangeProc [マウント]" );

			// The stored password takes the new value only after PWChange succeeds, and it keeps
			// that value even if the following mount fails.
			m_strPassword = m_strNewPassword;
			if (CCommon.g_CryptFile.Mount(m_strPassword) == false)
			{
				CCommon.g_log.Print(0, "  PWCangeProc Mount [NG]" );
				return false;
			}
			CCommon.g_log.Print(0, "  PWCangeProc [OK]" );
			return true;
		}

		//------------------------------
		//	フォーマット
		//------------------------------
		public bool FileFormatProc()
		{
			if (CCommon.g_CryptFile.Format(m_strPassword) == false)
			{
				CCommon.g_log.Print(0, "  FileFormatProc Format [NG]" );
				return false;
			}
			
			if (CCommon.g_CryptFile.Mount(m_strPassword) == false)
			{
				CCommon.g_log.Print(0, "  FileFormatProc Mount [NG]" );
				return false;
			}

			// After a 500 ms pause, a missing MountDrive directory counts as failure even though
			// Mount returned true.
			System.Threading.Thread.Sleep(500);
			if ( Directory.Exists(CCommon.g_CryptFile.MountDrive) == false)
			{
				CCommon.g_log.Print(0, "  FileFormatProc Check [NG]" );
				return false;
			}

			CCommon.g_log.Print(0, "  FileFormatProc [OK]" );
			return true;
		}

		//-----------------------------------
		//	コードファイルに「PROC」を書き込む
		//-----------------------------------
		public void WriteProcData(string type)
		{
			// Appends one line with timestamp, type and m_Count to Log\makeCrypt.log under
			// g_DataPath, creating the folder if needed; write errors are ignored.
			string path = string.Format("{0}\\Log" , CCommon.g_DataPath);
			if ( Directory.Exists(path) == false)
				Directory.CreateDirectory(path);

			string strLogFile = string.Format("{0}\\makeCrypt.log", path);
			string strLine = string.Format("{0}  {1}:{2}", DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss"), type, m_Count.ToString());
			System.IO.StreamWriter writer;
			try
			{
				writer = new System.IO.StreamWriter(strLogFile, true);
				writer.WriteLine(strLine);
				writer.Flush();
				writer.Close();
			}
			catch
			{
			}
		}
	}
}

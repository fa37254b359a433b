/*
 * Reads command-line switches into CCommon globals at startup and exits with code -1 when the menu
 * file or ID is absent. It then runs InitProc, which sets paths, sets up logging, reads a product
 * name from an encrypted file, takes a named mutex against a second instance and, outside mode 1,
 * checks and writes marker files in the Env folder. SetPath must run before SetLog and runCheck
 * because they build on the paths it stores. Mode 1 opens Type2_Window_Control and other modes
 * open Start_Window. On exit the mutex is released and the client marker is deleted when this
 * process passed the check.
 */
namespace belneNo
{
	/// <summary>
	/// App.xaml の相互作用ロジック
	/// </summary>
	public partial class App : System.Windows.Application
	{
		/// <summary>
		/// True only when runCheck(true) succeeded in InitProc; Application_Exit deletes
		/// runClient.dat only then.
		/// </summary>
		private bool m_bRun = false;
		/// <summary>
		/// Non-null only while this process owns the mutex; it is held for the whole run and
		/// released in Application_Exit.
		/// </summary>
		private static System.Threading.Mutex m_mutex = null;

		/// <summary>
		/// アプリケーション[開始]ハンドラ
		/// </summary>
		/// <param name="sender"> </param>
		/// <param name="e"> </param>
		private void Application_Startup(object sender, System.Windows.StartupEventArgs e)
		{
			// Persists across arguments, so a later unparsable /M: keeps the earlier value;
			// g_execMode is written only when an /M: switch is present.
			int i_mode = 1;

			foreach (System.String arg in e.Args)
			{
				// Switches match case-insensitively through this uppercase copy; /F: takes its
				// value from the original argument, but /ID: and /P: values are uppercased, e.g.
				// "/p:abc.ini" gives "ABC.INI".
				var work_arg = arg.ToUpper();

				if (work_arg.StartsWith("/D:") == true)
				{	// /D: 起動時間 は使用しない

				}
				else if (work_arg.StartsWith("/F:") == true)
				{	// /Fメニュー用ファイル
					CCommon.g_codeFile = arg.Substring(3);

				}
				else if (work_arg.StartsWith("/M:") == true)
				{	// /Mマジック番号
					// A non-numeric value such as "/M:x" is ignored and leaves i_mode unchanged.
					try
					{
						i_mode = int.Parse(work_arg.Substring(3));

					}
					catch {}

					// ExecMode 0:WinBird 1:自宅用
					CCommon.g_execMode = i_mode;

				}
				else if (work_arg.StartsWith("/ID:") == true)
				{	// /ID:ユーザーＩＤ
					CCommon.g_strUSBKeyID = work_arg.Substring(4);

				}
				else if (work_arg.StartsWith("/T:") == true)
				{	// /T:

				}
				else if (work_arg.StartsWith("/P:") == true)
				{	// /P:パラメータファイル名
					CCommon.g_paramFile = work_arg.Substring(3);
				}
			}

			if (CCommon.g_codeFile == "" || CCommon.g_strUSBKeyID == "")
			{			// 必要なパラメータが設定されてないときは終了
				WriteEventLog();

				Shutdown(-1);
				return;
			}

			// ExecMode 0:WinBird 1:自宅用
			if (CCommon.g_execMode > 1)
			{			// コンテナは 0:WinBird 1:自宅用のみ
				// Any mode above 1, e.g. 2, runs as mode 1 with the version suffix and flag set;
				// negative modes pass unchanged and take the Start_Window path.
				CCommon.g_execMode = 1;

				// 暗号化モジュールが「自宅用」専用から来てるので「C」を付けて回避
				CCommon.APP_Version1 += "C";
				CCommon.g_KANIE = true;
			}

			// False covers a missing product name, a second instance, a missing drive, or a
			// refusal from runCheck.
			if (InitProc() == false)
			{			// 多重起動状態で終了
				Shutdown(-1);
				return;
			}

			if (CCommon.g_execMode == 1)
			{			// 自宅用
				var winMain = new Type2_Window_Control();
				winMain.Show();

			}
			else
			{			// WinBird
				var winStart = new Start_Window();
				winStart.Show();
			}
		}

		/// <summary>
		/// アプリケーション[終了]ハンドラ
		/// </summary>
		/// <param name="sender"> </param>
		/// <param name="e"> </param>
		private void Application_Exit(object sender, System.Windows.ExitEventArgs e)
		{
			// The mutex is non-null only if this instance acquired it, so ReleaseMutex runs on an
			// owned mutex.
			if (m_mutex != null)
			{
				m_mutex.ReleaseMutex();
				m_mutex.Close();
			}

			// Mode 1 never writes the marker file, so there is nothing to delete.
			if (CCommon.g_execMode == 1)
			{
				return;
			}

			if (m_bRun == true)
			{
				runCheck(false);
			}
		}

		/// <summary>
		/// イベントログ書き込み
		/// </summary>
		private void WriteEventLog()
		{
			System.String strEventSource = "WinBird";

			try
			{
				// Creating an event source can throw, for example without administrator rights;
				// any failure is swallowed so the shutdown still proceeds.
				if (System.Diagnostics.EventLog.SourceExists(strEventSource) == false)
				{
					System.Diagnostics.EventLog.CreateEventSource(strEventSource, System.String.Empty);
				}
				System.Diagnostics.EventLog.WriteEntry(strEventSource, "引数が不正です。", System.Diagnostics.EventLogEntryType.Error);

			}
			catch
			{
				// 異常時はログ出力しない
			}
		}

		/// <summary>
		/// 初期処理
		/// </summary>
		private bool InitProc()
		{
			// パス
			SetPath();

			// 設定ファイル
			SetLog();

			// プロダクトＩＤ
			if (GetProduct() == false)
			{
				// GetProduct has already shown a message box.
				return false;
			}

			/* 多重起動防止 */
			if (checkDuprex() == false)
			{			// 多重起動
				Shutdown();
				return false;
			}

			/* ウインドウ制御情報取得 */
			System.String strRoot = System.IO.Path.GetPathRoot(CCommon.g_codeFile);
			// Only the root of the menu file path is checked, not the file itself.
			if (System.IO.Directory.Exists(strRoot) == false)
			{		// メニュー用ファイルが存在しないドライブの場合は終了
				return false;
			}

			if (CCommon.g_execMode != 1)
			{			// WinBird起動確認 「自宅用」は不要
				m_bRun = runCheck(true);
				if (m_bRun == false)
				{		// 終了
					return false;
				}
			}

			return true;
		}

		/// <summary>
		/// ワーク・ディレクトリ作成
		/// </summary>
		private void SetPath()
		{
			// 自分自身の実行ファイルのあるディレクトリパスを取得
			CCommon.g_AppPath = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location);

			// Data、Env ディレクトリをセットする。
			if (CCommon.g_execMode == 1)
			{
				// Mode 1 returns here, so g_EnvPath is not set and no folders are created.
				CCommon.g_DataPath = System.String.Format("{0}\\{1}", CCommon.g_AppPath, "wbUSBSys");
				return;

			}
			else
			{
				// The search is case-sensitive and needs a match past position 0; e.g.
				// "C:\WinBird\Bin" gives base "C:\WinBird" and Data path
				// "C:\WinBird\Data\wbWorkSS".
				System.Int32 iIdx = CCommon.g_AppPath.IndexOf("WinBird");
				if (iIdx > 0)
				{	// 実行ディレクトリにWinBirdが含まれている場合
					System.String strBasePath = CCommon.g_AppPath.Substring(0, iIdx + 7);
					CCommon.g_DataPath = System.String.Format("{0}\\Data\\{1}", strBasePath, "wbWorkSS");
					CCommon.g_EnvPath = System.String.Format("{0}\\Env\\{1}", strBasePath, "wbWorkSS");

				}
				else
				{	// 実行ディレクトリの2つ上のディレクトリから見ていく
					// Two levels up: "D:\x\y\Bin" resolves to "D:\x\Data\wbWorkSS" after
					// GetFullPath.
					CCommon.g_DataPath = System.String.Format("{0}\\..\\..\\Data\\{1}", CCommon.g_AppPath, "wbWorkSS");
					CCommon.g_DataPath = System.IO.Path.GetFullPath(CCommon.g_DataPath);

					CCommon.g_EnvPath = System.String.Format("{0}\\..\\..\\Env\\{1}", CCommon.g_AppPath, "wbWorkSS");
					CCommon.g_EnvPath = System.IO.Path.GetFullPath(CCommon.g_EnvPath);
				}
			}

			// Dataフォルダ作成
			if (System.IO.Directory.Exists(CCommon.g_DataPath) == false)
			{
				System.IO.Directory.CreateDirectory(CCommon.g_DataPath);
			}

			// Envフォルダ作成
			if (System.IO.Directory.Exists(CCommon.g_EnvPath) == false)
			{
				System.IO.Directory.CreateDirectory(CCommon.g_EnvPath);
			}
		}

		/// <summary>
		/// 設定ファイル取得
		/// </summary>
		private void SetLog()
		{
			System.String strIni;
			System.Int32 sLogLevel = 0;
			System.String strDllLogFile;

			System.Text.StringBuilder strTemp = new System.Text.StringBuilder(1024);

			/* 設定ファイル取得 */
			if (CCommon.g_execMode == 1)
			{		// 自宅用
				// Mode 1 keeps the ini and log beside the executable; other modes read Setting.ini
				// from Env and log under Data\Log.
				strIni = System.String.Format("{0}\\Setting.ini", CCommon.g_AppPath);
				strDllLogFile = System.String.Format("{0}\\belneNo.log", CCommon.g_AppPath);

			}
			else
			{
				strIni = System.String.Format("{0}\\Setting.ini", CCommon.g_EnvPath);

				System.String strLogPath = System.String.Format("{0}\\Log", CCommon.g_DataPath);
				if (System.IO.Directory.Exists(strLogPath) == false)
				{
					System.IO.Directory.CreateDirectory(strLogPath);
				}
				strDllLogFile = System.String.Format("{0}\\belneNo.log", strLogPath);
			}

			// ログレベル
			CCommon.GetPrivateProfileString("Debug", "belneNo", "0", strTemp, strTemp.Capacity, strIni);
			// A missing key yields the default "0" and a non-numeric value leaves 0; level 9 or
			// more turns on g_debug.
			System.Int32.TryParse(strTemp.ToString(), out sLogLevel);

			/* ログ記録準備 */
			CCommon.g_log = new CLog(strDllLogFile, false);
			CCommon.g_log.Level = sLogLevel;

			CCommon.g_debug = (sLogLevel >= 9) ? true : false;

		}

		/// <summary>
		/// プロダクトID取得
		/// </summary>
		private bool GetProduct()
		{
			System.String strCodeFile;		// M11+ 標準ファイル名は fff-1.dat

			// 「コンテナ」
			if (CCommon.g_execMode == 1)
			{	// 「自宅用」
				strCodeFile = System.String.Format("{0}\\fff.dat", CCommon.g_AppPath);
			}
			else
			{	// 「WinBird」
				strCodeFile = System.String.Format("{0}\\fff-1.dat", CCommon.g_AppPath);
			}

			// 暗号化 プロジェクト名 取得
			System.String strAppName = "";
			if (System.IO.File.Exists(strCodeFile))
			{	// 暗号化ファイルが存在する場合
				decryptProduct("Win Bird", strCodeFile, out strAppName);
			}
			// A missing file, a decryption error or a name with no terminator all end here with a
			// message and false.
			if (strAppName == "")
			{
				System.Windows.MessageBox.Show("暗号化に必要なファイルが利用できません。", CCommon.g_AppName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Asterisk);                                                
				return false;
			}
			CCommon.g_AppName = strAppName;

			// ウインドウタイトル設定
			if (CCommon.g_execMode == 1)
			{	// 「自宅用」
				// The literal used as the password is removed from the product name before the
				// mode suffix is appended.
				CCommon.g_AppTitle = System.String.Format("{0} - 自宅用", strAppName.Replace("Win Bird", ""));
			}
			else
			{	// 「WinBird」
				CCommon.g_AppTitle = System.String.Format("{0} - コンテナ", strAppName.Replace("Win Bird", ""));
			}

			return true;
		}

		/// <summary>
		/// 多重起動防止
		/// </summary> 
		private bool checkDuprex()
		{
			// WaitOne(0) does not block: when another process holds the named mutex, the handle is
			// closed and false is returned.
			m_mutex = new System.Threading.Mutex(false, "belneNo");
			if (m_mutex.WaitOne(0, false) == false)
			{
				m_mutex.Close();
				m_mutex = null;
				return false;
			}

			return true;
		}

		/// <summary>
		/// 暗号解除プロダクト名取得
		/// </summary>
		private bool decryptProduct(System.String strPasswd, System.String inputFileName, out System.String strName)
		{
			strName = "";
			System.IO.FileStream fsi = null;

			try
			{
				if (inputFileName == "")
				{
					return false;
				}

				byte[] salt = new byte[] { 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00 };

				// The key is derived from the password with MD5 for RC2, and the same salt bytes
				// serve as the IV.
				System.Security.Cryptography.PasswordDeriveBytes pdb = new System.Security.Cryptography.PasswordDeriveBytes(strPasswd, salt);
				byte[] key = pdb.CryptDeriveKey("RC2", "MD5", 0, salt);

				// 暗号解除
				fsi = new System.IO.FileStream(inputFileName, System.IO.FileMode.Open, System.IO.FileAccess.Read);
				System.Security.Cryptography.RC2CryptoServiceProvider r = new System.Security.Cryptography.RC2CryptoServiceProvider();
				r.Key = key;
				r.IV = salt;
				System.Security.Cryptography.ICryptoTransform desdecrypt = r.CreateDecryptor();
				System.Security.Cryptography.CryptoStream cs = new System.Security.Cryptography.CryptoStream(fsi, desdecrypt, System.Security.Cryptography.CryptoStreamMode.Read);

				/* 復号データ 取得 */
				System.IO.StreamReader sr = new System.IO.StreamReader(cs);

				// A single Read takes at most 255 decrypted bytes, decoded as code page 932; the
				// buffer starts zeroed, so a 10-byte read leaves a NUL right after it that ends
				// the name.
				byte[] bWork = new byte[255];
				System.Int32 iReadLen = cs.Read(bWork, 0, bWork.Length);
				if (iReadLen > 0)
				{
					strName = System.Text.Encoding.GetEncoding(932).GetString(bWork);

					System.Int32 iEndPos = strName.IndexOf('\0');
					if (iEndPos > 0)
					{
						strName = strName.Substring(0, iEndPos);
					}
					else
					{
						// No NUL, or a NUL at index 0, gives an empty name, which makes GetProduct
						// fail.
						strName = "";
					}
				}

				cs.Close();
				sr.Close();

				return true;

			}
			catch
			{
				// Any exception leaves strName empty and closes the file stream before returning
				// false.
				if (fsi != null)
				{
					fsi.Close();
				}
				// 異常時は戻りで見るし、プロダクト未設定での続行はインストーラーのみなのでエラー
				// フローティングで利用できないと仮定しているのでエラーにしておく

				return false;
			}
		}

		/// <summary>
		/// belneNo.exe 起動確認
		/// </summary>
		private bool runCheck(bool bStart)
		{
			System.String strFileName;

			strFileName = System.String.Format("{0}\\runClient.dat", CCommon.g_EnvPath);

			System.String strFileName2 = System.String.Format("{0}\\runCtrl.dat", CCommon.g_EnvPath);

			if (bStart == true)
			{		// 開始
				// runCtrl.dat signals that the management module is running; its content, a user
				// name, is shown and startup is refused.
				if (System.IO.File.Exists(strFileName2))
				{	// コントローラ起動中
					using (System.IO.StreamReader sr = new System.IO.StreamReader(strFileName2, System.Text.Encoding.GetEncoding("Shift_JIS")))
					{
						System.String strUser = sr.ReadToEnd();
						System.String strMsg = System.String.Format("「{0} - 管理モジュール」が\n起動中です。( {1} )", CCommon.g_AppName, strUser);

						System.Windows.MessageBox.Show(strMsg, CCommon.g_AppName, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Asterisk);
						return false;
					}
				}

				// An existing runClient.dat is accepted as is; since this still returns true, this
				// process deletes it on exit.
				if (System.IO.File.Exists(strFileName) == true)
				{	// WinBird 起動中
					return true;
				}

				// Records the current Windows user name, overwriting any earlier content.
				using (System.IO.StreamWriter sw = new System.IO.StreamWriter(strFileName, false, System.Text.Encoding.GetEncoding("Shift_JIS")))
				{
					System.String strUser = System.Environment.UserName;
					sw.Write(strUser);
				}

			}
			else
			{	// 終了
				try
				{
					// Deletion errors are ignored so exit always completes.
					System.IO.File.Delete(strFileName);
				}
				catch
				{	// IOException、SecurityException、ArgumentException、UnauthorizedAccessException、PathTooLongException、NotSupportedException　をキャッチ
				}
			}

			return true;
		}

	}
}

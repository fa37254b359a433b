/*
 * Mounts, unmounts, re-keys and reformats an encrypted container file by running wbCrypt.exe or
 * wbCryptFormat.exe with built command lines. Most calls go through a pipe request and wait for a
 * shared end-marker file; the X variants start wbCrypt.exe directly and wait for it to exit. The
 * container password is always the device ID prefix joined to the user password. MountDrive holds
 * the mounted root (for example "G:\"), which Unmount, UnmountX and Dispose read and clear.
 * PWChange depends on a prior successful Mount(string), which stores the password.
 */
using System;
using System.Text.RegularExpressions;
using System.IO;
using System.Security;
using System.Security.AccessControl;
using System.Security.Permissions;
using System.Diagnostics;
using System.Threading;

namespace belneNo
{
    class CwbCryptFile : IDisposable
    {
        public string MountDrive { get; set; }
        private string _OpenPassword = "";
        /// <summary>
        /// Prefix added to every password before it is passed on; it stays empty unless
        /// CCommon.g_strUSBKeyID splits into exactly two parts on '\'.
        /// </summary>
        private string _deviceID = "";
        private string _codeFile;

        private bool _disposed = false;
        public CwbCryptFile(int type, string codeFile)
        {
            _codeFile = codeFile;
            MountDrive = "";

            // For an ID with exactly one backslash, the part after it becomes the prefix; with
            // none, or with more than one, the prefix stays empty.
            string[] s = CCommon.g_strUSBKeyID.Split('\\');
            if (s.Length == 2)
            {
                _deviceID = s[1];
            }
        }

        //ファイナライザ（非管理リソースの解放のみ）
        ~CwbCryptFile()
        {
            Dispose(false);
        }
        //ファイナライザにより自動的に呼ばれる場合：isDisposing＝false
        //明示的に呼ばれた場合：isDisposing＝true
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
        /// <summary>
        /// Unmounts only while a drive is recorded. When g_execMode is 1, the direct-process path
        /// is used, so a mount made with MountX is undone the same way.
        /// </summary>
        protected virtual void Dispose(bool isDisposing)
        {
            if (!_disposed)
            {
                CCommon.g_log.Print(0, "  Dispose [{0}]", MountDrive);

                if (MountDrive != "")
                {
                    if (CCommon.g_execMode == 1)
                    {
                        UnmountX();
                    }
                    else
                    {
                        Unmount();
                    }
                    MountDrive = "";
                }
            }

            // Set even on a second call, so a finalizer run after Dispose does nothing.
            _disposed = true;
        }

		public bool Mount()
		{
			CCommon.g_log.Print(5, "+ Mount [{0}]", _OpenPassword == "" ? "" : "****");
			// The stored password is set only by a successful Mount(string), so this overload
			// fails until one has happened.
			if (_OpenPassword == "") return false;

			return Mount(_OpenPassword);
		}

        public bool Mount(string strPW)
        {
            MountDrive = "";
            if (!File.Exists(_codeFile))
            {
                CCommon.g_log.Print(0, "- Mount [データ領域が認識できません]");
                return false;
            }

            string strMountDrive = "";


            //空きドライブを探す
            for (int k = 2; k < 25; k++)
            {
                string s = string.Format("{0}:\\", (char)('A' + k));
                DriveInfo dinfo = new DriveInfo(s);
                if (dinfo.DriveType == DriveType.NoRootDirectory)
                {
                    strMountDrive = s.Substring(0, 1);
                    break;
                }
            }
            if (strMountDrive == "")
            {
                CCommon.g_log.Print(0, "- Mount [空きドライブが不足しています]");
                return false;
            }
            // The same prefix is added in Format and PWChange, so a container made by Format opens
            // with the same user password here.
            string strCryptPW = _deviceID + strPW;

            string strParam =
                string.Format("/v \"{0}\" /l{1} /a /p \"{2}\" /s /q",
                _codeFile, strMountDrive, EscapeArg(strCryptPW));

            if (!execCrypt(strParam)) return false;

            string strDrive = string.Format("{0}:\\", strMountDrive);
            bool okMode = false;
            // Polls up to 20 times at 500 ms, about 10 seconds, for the new drive root to appear;
            // if it never appears, false is returned and no state changes.
            for(int i=0; i<20; i++)
			{
                Thread.Sleep(500);
                if (Directory.Exists(strDrive))
                {
                    okMode = true;
                    break;
                }
            }
			if (okMode)
			{
				MountDrive = strDrive;
                // Remembered for the parameterless Mount and for PWChange.
                _OpenPassword = strPW;
                CCommon.g_log.Print(5, "- Mount [{0}]", MountDrive);
                return true;
			}
            return false;
        }
        public bool Unmount()
        {
            if (MountDrive == "") return true;

            string strLetter = MountDrive.Substring(0, 1);
            // /d with the letter dismounts; only the first character of MountDrive (such as "G"
            // from "G:\") is used.
            string strParam = string.Format("/d{0} /s /q /f", strLetter);
            if (!execCrypt(strParam)) return false;

            MountDrive = "";
            return true;
        }

        public bool PWChange(string strNewPW)
		{
            // The m_bFormatting flag is raised only while the external tool runs and is lowered
            // again whatever the result.
            CCommon.m_bFormatting = true;
            string strNewCryptPW = _deviceID + strNewPW;
            // Uses the password from the last successful Mount(string); if there was none, the old
            // password is the prefix alone.
            string strOldCryptPW = _deviceID + _OpenPassword;

            string strParam =
                string.Format("/v \"{0}\" /p \"{1}\" /n \"{2}\"",
                _codeFile, EscapeArg(strOldCryptPW), EscapeArg(strNewCryptPW));

            bool bRC = execCrypt(strParam);
            CCommon.m_bFormatting = false;
            return bRC;
        }

        public bool Format(string strPW)
        {
            //Driveの中のフォルダを削除するが wbUSBSys フォルダはのこす
            string[] strFiles = Directory.GetDirectories(this._codeFile.Substring(0, 3));
            bool ok;
            string fileName;
            foreach (string d1 in strFiles)
			{
                ok = true;
                fileName = Path.GetFileName(d1);
                // The comparison ignores case, so "WBUSBSYS" is kept too; each other top-level
                // folder is deleted with its contents, and a failed delete is logged and skipped.
                if (string.Compare(fileName, "wbUSBSys", true) == 0)
                    ok = false;

                if (ok)
                {
                    try
                    {
                        CCommon.g_log.Print(0, "  Format [{0}]", fileName);
                        Directory.Delete(d1, true);
                    }
                    catch (Exception e)
                    {
                        CCommon.g_log.Print(0, "* Format [{0}]", e.Message);
                    }
                }
            }

            //ドライブの空き容量を調べる
            long sz = 0;
            try
            {
                DriveInfo dinfo = new DriveInfo(_codeFile);
                // The new container is sized to the free space left after the deletions, minus 256
                // bytes.
                sz = dinfo.TotalFreeSpace - 256;
            }
            catch (Exception e)
            {
                CCommon.g_log.Print(0, "* Format [{0}]", e.Message);
                return false;
            }

            CCommon.m_bFormatting = true;
            string strCryptPW = _deviceID + strPW;
            string strParam =
                string.Format("/v \"{0}\" /s {1} /p \"{2}\"",
                _codeFile, sz, EscapeArg(strCryptPW));

            bool bRC = execFormat(strParam);
            CCommon.m_bFormatting = false;

            return bRC;
        }

        //コマンドライン引数の引用符内で使えるようにエスケープする
        private static string EscapeArg(string arg)
        {
            if (string.IsNullOrEmpty(arg)) return arg;
            // Each double quote is preceded by double its run of backslashes plus one more, so
            // a\"b becomes a\\\"b, and a lone " becomes \".
            string s = Regex.Replace(arg, @"(\\*)""", @"$1$1\""");
            // Trailing backslashes are doubled so they do not escape the closing quote added by
            // the caller, so ab\ becomes ab\\.
            return Regex.Replace(s, @"(\\+)$", "$1$1");
        }

		private bool execCrypt(string strParam)
		{
            bool bRC = false;
            string strExec = string.Format("{0}\\wbCrypt.exe", CCommon.g_AppPath);
            // The request text is "exec:" followed by the program path, a comma and the arguments.
            string strArg = string.Format("exec:{0},{1}", strExec, strParam);

			if (CCommon.SendPipe(strArg))
			{
				// Success is signalled only by the shared end-marker file appearing. It is checked
				// every 500 ms and deleted so the next request starts clean, and false is returned
				// only when the pipe send fails.
				for (; ; )
				{
					if (File.Exists(CCommon.m_strAppEndFile))
					{
						try
						{
                            File.Delete(CCommon.m_strAppEndFile);
                        }
                        catch { }

                        bRC = true;
                        break;
					}
					Thread.Sleep(500);
				}
			}
            return bRC;
		}

        private bool execFormat(string strParam)
        {
            bool bRC = false;
            string strExec = string.Format("{0}\\wbCryptFormat.exe", CCommon.g_AppPath);
            string strArg = string.Format("exec:{0},{1}", strExec, strParam);

            if (CCommon.SendPipe(strArg))
            {
                // Same wait as execCrypt, using the same end-marker file.
                for (; ; )
                {
                    if (File.Exists(CCommon.m_strAppEndFile))
                    {
                        try
                        {
                            File.Delete(CCommon.m_strAppEndFile);
                        }
                        catch { }

                        bRC = true;
                        break;
                    }
                    Thread.Sleep(500);
                }
            }
            return bRC;
        }

        //バックグラウンド用API
        public bool MountX(string strPW)
        {
            // Same steps as Mount(string), except the tool is started directly and the password is
            // not stored, so the parameterless Mount and PWChange do not see it.
            MountDrive = "";
            if (!File.Exists(_codeFile))
            {
                CCommon.g_log.Print(0, "- Mount [データ領域が認識できません]");
                return false;
            }

            string strMountDrive = "";


            //空きドライブを探す
            for (int k = 2; k < 25; k++)
            {
                string s = string.Format("{0}:\\", (char)('A' + k));
                DriveInfo dinfo = new DriveInfo(s);
                if (dinfo.DriveType == DriveType.NoRootDirectory)
                {
                    strMountDrive = s.Substring(0, 1);
                    break;
                }
            }
            if (strMountDrive == "")
            {
                CCommon.g_log.Print(0, "- Mount [空きドライブが不足しています]");
                return false;
            }
            string strCryptPW = _deviceID + strPW;

            string strParam =
                string.Format("/v \"{0}\" /l{1} /a /p \"{2}\" /s /q",
                _codeFile, strMountDrive, EscapeArg(strCryptPW));

            if (!execCryptX(strParam)) return false;

            string strDrive = string.Format("{0}:\\", strMountDrive);
            bool okMode = false;
            for (int i = 0; i < 20; i++)
            {
                Thread.Sleep(500);
                if (Directory.Exists(strDrive))
                {
                    okMode = true;
                    break;
                }
            }
            if (okMode)
            {
                MountDrive = strDrive;
                CCommon.g_log.Print(5, "- Mount [{0}]", MountDrive);
                return true;
            }
            return false;
        }
        //バックグラウンド用API
        public bool UnmountX()
        {
            if (MountDrive == "") return true;

            string strLetter = MountDrive.Substring(0, 1);
            string strParam = string.Format("/d{0} /s /q /f", strLetter);
            if (!execCryptX(strParam)) return false;

            MountDrive = "";
            return true;
        }

        /// <summary>
        /// Runs wbCrypt.exe in this process and blocks until it exits. The exit code is not read,
        /// so true means only that it started and finished; any exception is logged and gives
        /// false.
        /// </summary>
        private bool execCryptX(string strParam)
        {
            CCommon.g_log.Print(5, "  execCryptX");

            bool bRC = false;
            string strPath = string.Format("{0}\\wbCrypt.exe", CCommon.g_AppPath);

            try
            {
                Process p1 = Process.Start(strPath, strParam);
                p1.WaitForExit();
                p1.Dispose();
                bRC = true;
            }
            catch (Exception e)
            {
                CCommon.g_log.Print(0, "* execCryptX [{0}]", e.Message);
            }

            return bRC;
        }
    }
}

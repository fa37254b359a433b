/*
 * Writes timestamped, level-filtered lines to one text file through a StreamWriter that stays open
 * between calls. SetFile closes any current writer and opens the new path. Print formats, writes
 * and flushes each line. All I/O errors are swallowed, so if no file could be opened the lines are
 * lost without notice.
 */
using System;
using System.IO;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Interop;


using Microsoft.Win32;
using System.Windows.Media.Effects;

namespace belneNo
{
	class CLog
	{
		/// <summary>
		/// This is the highest message type that Print still writes; with the default 0, only type
		/// 0 or lower passes.
		/// </summary>
		private int	m_iLevel = 0;
		private bool	m_bAppend = false;
		private System.IO.StreamWriter	m_objStream;

		protected bool m_disposed = false;

		//------------------------------
		//	プロパティ
		//------------------------------
		public int Level {
			set {
				m_iLevel = value;
			}
		}

		private string m_strFile = "";
		
		//============================
		//	コンストラクタ
		//============================
		public CLog(string strFile = "" , bool bAppend = false)
		{
			if( strFile == "" ){
				return;
			}
			SetFile( strFile , bAppend );
		}

		//============================
		//	ファイルセット
		//============================
		public void SetFile(string strFile , bool bAppend = false)
		{
			// CloseFile also resets m_strFile, so the new file name and append flag must be stored
			// after it runs.
			CloseFile();
			m_bAppend = bAppend;
			m_strFile = strFile;
			OpenFile();
		}

		//============================
		//	ログ出力
		//============================
		public void Print(int iType , string strFormat , params string[] arg )
		{
			try {
				// Example: with Level set to 1, types 0 and 1 are written and type 2 is dropped.
				if (iType > m_iLevel)
					return;
					
				DateTime	dt;
				dt = DateTime.Now;
				string strMsg = dt.ToString("yyyy/MM/dd HH:mm:ss  ") + strFormat;

				string strBuff;
				// Without arguments the text is not run through string.Format, so literal braces
				// in it are written as they are.
				if( arg.Length == 0 ){
					strBuff = strMsg;
				} else {
					strBuff = string.Format( strMsg , arg );
				}
				m_objStream.WriteLine( strBuff );
				m_objStream.Flush();

			} catch  {
			}
		}

		//------------------------------
		//	ファイルオープン
		//------------------------------
		private void OpenFile()
		{
			if( m_strFile == "" ){
				return;
			}
			try {
				m_objStream = new System.IO.StreamWriter( m_strFile , m_bAppend );
			} catch {
			}
		}

		//------------------------------
		//	ファイルクローズ
		//------------------------------
		private void CloseFile()
		{
			if( m_objStream != null ) {
				try	{
					try {
						m_objStream.Close();
					} catch {
					}
				} finally {
					m_objStream = null;
					m_strFile = "";
				}
			}
		}
	}
}

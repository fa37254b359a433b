/*
 * Builds the user notice text about what the app restricts and how to edit files. It exposes that
 * text and a checkbox state to bindings through property-change events, and stores the checkbox in
 * the current user's registry. showMsg fills dispMsg from the position flags in
 * CCommon.m_strRestrict, then loads Checked from the NoShowMemo value. Window_Closed writes
 * Checked back as 1 or 0, so showMsg should run before the window is shown.
 */
using Microsoft.Win32;
using System;
using System.ComponentModel;
using System.Windows;

namespace belneNo
{
    public class ccNotes : Window, INotifyPropertyChanged
    {

        public event PropertyChangedEventHandler PropertyChanged;

        protected void OnPropertyChanged(string name)
        {
            // The handler is copied to a local first, so an unsubscribe between the null check and
            // the call cannot lead to invoking null.
            PropertyChangedEventHandler handler = PropertyChanged;
            if (handler != null)
            {
                handler(this, new PropertyChangedEventArgs(name));
            }
        }

        static ccNotes()
        {
        }

        /// <summary>
        /// SetValue creates the key if it is missing. Any failure is reported in a message box
        /// rather than thrown, so closing still completes.
        /// </summary>
        protected void Window_Closed(object sender, EventArgs e)
        {
            try
            {
                string sKey = string.Format(@"HKEY_CURRENT_USER\{0}", @"SOFTWARE\ZalveBex\wbWorkSS\wbUSBSys");
                // Only true stores 1; false stores 0.
                int iChk = (Checked == true) ? 1 : 0;
                Microsoft.Win32.Registry.SetValue(sKey, "NoShowMemo", iChk);
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "err");
            }
        }

        public bool Checked { get; set; }
        public string dispMsg { get; set; }
        public void showMsg()
        {
            char[] rst;
            // The flags are read by character position, so the string must hold at least 11
            // characters because index 10 is read. Positions 3 and 5 through 8 are not read here.
            rst = CCommon.m_strRestrict.ToCharArray();
            string sO = String.Format("「{0}」", CCommon.g_AppName);

            string sVal = "";
            sVal += "■ 対応ＯＳについて\r\n";
            sVal += "　このアプリは、Windows 8.1 / 10 / 11 且つ .Net Framework 4.5以上 の環境で動作可能です。\r\n";
            sVal += "　ＯＳのアップデートには注意してください。\r\n";
            sVal += "\r\n";

            sVal += "■ デスクトップ上のアイコンが消えます。" + sO + "終了後、アイコンは表示されます。\r\n";
            sVal += "\r\n";
            sVal += "■ デスクトップ上のガジェット／サイドバーが消えます。" + sO + "終了後、サインイン(ログオン)しなおすか[スタート]メニューより起動してください。\r\n";
            sVal += "\r\n";
            sVal += "■ " + sO + "を終了するまでは\r\n";
            sVal += "　・USBメモリを抜かないでください。\r\n";
            sVal += "　・サインアウト(ログオフ)、シャットダウンをしないでください。\r\n";
            sVal += "\r\n";
            sVal += "■ パソコンに以下の制限が施されます。\r\n";
            // With g_CALDARA set, the network line is always listed and rst[0] is ignored.
            if (CCommon.g_CALDARA)
            {
                sVal += "　・ネットワークの使用を制限\r\n";
            }
            else
            {
                if (rst[0] == '1')
                {
                    sVal += "　・ネットワークの使用を禁止\r\n";
                }
            }
            if (rst[1] == '1')
            {
                sVal += "　・印刷の使用を禁止\r\n";
            }
            if (rst[4] == '1')
            {
                sVal += "　・「コントロールパネル」の使用を禁止\r\n";
            }
            // Either flag adds the same single line, so both set still gives one line.
            if (rst[9] == '1' || rst[10] == '1')
            {
                sVal += "　・特定アプリの起動を禁止\r\n";
            }
            if (rst[2] == '1')
            {
                if (CCommon.g_CALDARA)
                {
                    sVal += "　・アプリの「名前を付けて保存」の使用を禁止(IEを除く)\r\n";
            }
                else
                {
                    sVal += "　・アプリの「名前を付けて保存」の使用を禁止\r\n";
                }
            }
            // Flag 4 drives three separate lines (control panel, command prompt/PowerShell, run
            // dialog), and flag 2 likewise drives three (save-as, explorer, jump list).
            if (rst[4] == '1')
            {
                sVal += "　・「コマンド プロンプト」/「Windows PowerShell」の使用を禁止\r\n";
            }
            if (rst[4] == '1')
            {
                sVal += "　・「ファイル名を指定して実行」の使用を禁止\r\n";
            }
            if (rst[2] == '1')
            {
                sVal += "　・「エクスプローラー」の使用を禁止\r\n";
            }
            sVal += "　・デスクトップ上での右クリックメニューの表示を禁止\r\n";
            if (rst[2] == '1')
            {
                sVal += "　・「ジャンプリスト」の使用を禁止(Windows 8.1/10/11)\r\n";
            }
            sVal += "　・ストア／ユニバーサル アプリの表示を禁止(Windows 8.1/10/11)\r\n";
            sVal += "　・スタート画面／クイックアクセスメニュー／アクションセンター 等の表示を禁止(Windows 10/11)\r\n";
            sVal += "　・「クリップボードの履歴」の使用を禁止(Windows 10/11)\r\n";
            sVal += "　等\r\n";

            sVal += "\r\n";

            sVal += "■ ファイルの編集方法について\r\n";
            sVal += "　・編集するファイルをダブルクリックしてください。\r\n";
            sVal += "　・アプリから新規作成を行った場合、ファイル名を付けての保存ができません。先にファイルを作成してください。\r\n";
            sVal += "　・ファイルの拡張子にデスクトップ アプリとの関連付けがされていないファイルを編集することはできません。\r\n";

            sVal += "\r\n";

            sVal += "■ その他\r\n";
            sVal += "　この画面はメニューの[表示]-[ご利用にあたり]より表示できます。";

            dispMsg = sVal;   //プロパティに値をセットします
            // Notifying after the assignment makes the bound view re-read the new text.
            this.OnPropertyChanged("dispMsg");

            try
            {
                string sKey = string.Format(@"HKEY_CURRENT_USER\{0}", @"SOFTWARE\ZalveBex\wbWorkSS\wbUSBSys");
                // When the value is absent under an existing key, the default 0 is returned. When
                // the key itself is absent, GetValue returns null, the cast throws, and the empty
                // catch leaves Checked unchanged.
                int iVal = (Int32)Microsoft.Win32.Registry.GetValue(sKey, "NoShowMemo", 0);
                // Only a stored 1 gives true; for example, 0 or 2 both give false.
                Checked = (iVal == 1) ? true : false;
                this.OnPropertyChanged("Checked");
            }
            catch
            {
            }
        }
    }
}

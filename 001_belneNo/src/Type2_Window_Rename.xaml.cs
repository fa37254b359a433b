/*
 * Renames one file or folder inside a given parent folder. The constructor takes that folder, the
 * current name and a folder flag. OnOK checks the typed name, renames through the Visual Basic
 * FileSystem helpers and closes with DialogResult true. Callers read _newName after a true result.
 * Any rejected input instead shows a message, returns focus to Name2 and keeps the dialog open.
 */
using System;
using System.IO;
using System.Windows.Controls;

using Microsoft.VisualBasic.FileIO;

namespace belneNo
{
    public partial class Type2_Window_Rename
    {
        /// <summary>
        /// Set only after a rename succeeds, so it stays empty on cancel or failure; for files it
        /// may include an extension appended in OnOK.
        /// </summary>
        public string _newName = "";
        private bool _bDirectory;
        private string _path;
        private void Window_ContentRendered(object sender, EventArgs e)
        {
            Name2.Focus();
        }

        /// <summary>
        /// OnOK joins path and each name with one backslash, so path is expected without a trailing
        /// separator.
        /// </summary>
        public Type2_Window_Rename(string path, string nowName, bool bDirectory )
        {
            InitializeComponent();

            Name1.Text = nowName;
            _bDirectory = bDirectory;
            _path = path;
        }

        private void OnOK(object sender, System.Windows.RoutedEventArgs e)
        {
            string old = $"{_path}\\{Name1.Text}";
            string newPath = $"{_path}\\{Name2.Text}";

            string newName=Name2.Text;
            // An empty new name is refused silently, with focus sent back to the input box.
            if( newName=="" )
            {
                Name2.Focus();
                return;
            }

            // The full paths are compared case-insensitively, so a change of case only, such as
            // report.txt to REPORT.txt, counts as the same name and is refused.
            if( string.Compare( old, newPath, true )==0 )
            {

                if( _bDirectory)
                {
                    CCommon.wbMessageBox(this, "同じフォルダーがあります。", CCommon.g_AppName, System.Windows.MessageBoxButton.OK);
                }
                else
                {
                    CCommon.wbMessageBox(this, "同じファイルがあります。", CCommon.g_AppName, System.Windows.MessageBoxButton.OK);
                }
                Name2.Focus();
                return;


            }
            // Folders skip the extension handling below and are renamed exactly as typed.
            if( _bDirectory )
            {
                if( Directory.Exists( newPath ) )
                {
                    CCommon.wbMessageBox(this, "同じフォルダーがあります。", CCommon.g_AppName, System.Windows.MessageBoxButton.OK);
                    Name2.Focus();
                    return;
                }

                try
                {
                    // RenameDirectory takes the full old path but only the new name; any exception
                    // is reported as a failed rename.
                    FileSystem.RenameDirectory( old, newName );
                    _newName = newName;
                }
                catch
                {
                    CCommon.wbMessageBox(this, "名前の変更ができませんでした。", CCommon.g_AppName, System.Windows.MessageBoxButton.OK, 
                            System.Windows.MessageBoxImage.Hand, System.Windows.MessageBoxResult.OK);
                    Name2.Focus();
                    return;
                }
                DialogResult = true;
                this.Close();
                return;
            }


            // A name typed without an extension keeps the old one: renaming report.txt to memo
            // gives memo.txt, both in the path checked below and in the name passed to RenameFile.
            string wk = Path.GetExtension(newPath);
            if( wk=="" )
            {
                //拡張子を追加
                newPath = Path.ChangeExtension(newPath, Path.GetExtension(old) );
                newName = Path.ChangeExtension( newName, Path.GetExtension(old) );
            }

            // A changed extension must be confirmed; No is the default, and any answer other than
            // Yes goes back to editing.
            if(  string.Compare( Path.GetExtension( old), Path.GetExtension(newPath ), true )!=0 )
            {
                string msg = "拡張子を変更すると、ファイルが使えなくなる可能性があります。\r\n\r\n変更しますか？";
                if( CCommon.wbMessageBox(this, msg, CCommon.g_AppName, System.Windows.MessageBoxButton.YesNo, 
                    System.Windows.MessageBoxImage.Question, System.Windows.MessageBoxResult.No) != System.Windows.MessageBoxResult.Yes )
                {
                    Name2.Focus();
                    return;
                }
            }


            // The existence check uses the final path, after any extension was appended.
            if( File.Exists( newPath ) )
            {
                CCommon.wbMessageBox(this, "同じファイルがあります。", CCommon.g_AppName, System.Windows.MessageBoxButton.OK);
                Name2.Focus();
                return;
            }

            try
            {
                FileSystem.RenameFile( old, newName );
                _newName = newName;
            }
            catch
            {
                CCommon.wbMessageBox(this, "名前の変更ができませんでした。", CCommon.g_AppName, System.Windows.MessageBoxButton.OK, 
                    System.Windows.MessageBoxImage.Hand, System.Windows.MessageBoxResult.OK);
                Name2.Focus();
                return;
            }
            DialogResult = true;
            this.Close();
        }

        private void OnCancel(object sender, System.Windows.RoutedEventArgs e)
        {
            DialogResult = false;
            this.Close();
        }
    }
}

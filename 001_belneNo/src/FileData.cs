/*
 * Describes one file or folder entry for data binding. The constructor reads the name, rounded-up
 * size, last write time and shell type name once, and the property setters raise PropertyChanged.
 * The Icon getter builds a new frozen WPF image on each read: it asks the shell for the item's
 * icon or, when mode is 1, for the icon of the program that CCommon.GetAppFile returns for the
 * path. Shell icon handles become a Bitmap, are destroyed, and are re-encoded as PNG into a
 * BitmapSource; resource icons stand in for missing or failing files.
 */
using System;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using System.Windows.Media;
using System.IO;
using System.Runtime.InteropServices;
using System.Drawing;
using System.Windows.Media.Imaging;

namespace belneNo
{
    public class FileData : INotifyPropertyChanged
    {
        //アイコンを取得するファイルの属性
        private const uint SHGFI_ICON = 0x000000100;
        //アイコンサイズが大きい
        private const uint SHGFI_LARGEICON = 0x000000000;
        //アイコンサイズが小さい
        private const uint SHGFI_SMALLICON = 0x000000001;
        //ファイルの種類を示す文字列を取得する
        private const uint SHGFI_TYPENAME = 0x000000400;

        /// <summary>
        /// Fills SHFILEINFO for a path, and the flags choose which member is filled: here either
        /// the icon handle or the type name.
        /// </summary>
        [DllImport("shell32.dll")]
        private static extern IntPtr SHGetFileInfo(
            string pszPath,
            uint dwFileAttributes,
            ref SHFILEINFO psfi,
            uint cbSizeFileInfo,
            uint uFlags);

        [DllImport("user32.dll")]
        private static extern bool DestroyIcon(IntPtr hIcon);

        //SHGetFileInfo関数で使われる構造体
        private struct SHFILEINFO
        {
            public IntPtr hIcon;          //アイコンへのハンドル
            public int iIcon;             //アイコンリスト内のインデックス
            public uint dwAttributes;     //ファイルの属性 
            /// <summary>
            /// These are fixed-length text buffers of 260 and 80 characters, so Marshal.SizeOf
            /// gives the struct size the shell expects.
            /// </summary>
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 260)]
            public string szDisplayName;  //ファイルの表示名
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 80)]
            public string szTypeName;     //ファイルの種類を表す文字列
        };

        public event PropertyChangedEventHandler PropertyChanged;

        protected void OnPropertyChanged(string name)
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(name));
            }
        }

        private string _Name;
        private DateTime _Date;
        private string _Kind = "";
        private int _Size;
        private bool _IsDirectory;
        private string _path = "";
        private int _mode;

        public string Name
        {
            get { return _Name; }
            set { _Name = value; OnPropertyChanged("Name"); }
        }
        public DateTime Date
        {
            get { return _Date; }
            set { _Date = value; OnPropertyChanged("Date"); }
        }
        public string DispDate
        {
            get
            {
                // Folders show an empty date and size, because the constructor reads those values
                // only for files.
                if (_IsDirectory) return "";
                return _Date.ToString();
            }
        }
        public string Kind
        {
            get { return _Kind; }
            set { _Kind = value; OnPropertyChanged("Kind"); }
        }
        public string Size
        {
            get
            {
                if (_IsDirectory) return "";
                return _Size + " KB";
            }
        }
        public ImageSource Icon
        {
            // Nothing is cached, so every read calls the shell again and returns a new image.
            get
            {
                if (_IsDirectory) //ディレクトリの時はフォルダのアイコン表示
                {
                    SHFILEINFO shinfo = new SHFILEINFO();
                    SHGetFileInfo(_path, 0, ref shinfo, (uint)Marshal.SizeOf(shinfo), SHGFI_ICON);
                    System.Drawing.Icon icon = System.Drawing.Icon.FromHandle(shinfo.hIcon);
                    Bitmap bitmap = icon.ToBitmap();
                    // Icon.FromHandle does not take ownership of the handle, so it is destroyed
                    // here after ToBitmap has drawn it into a separate Bitmap.
                    DestroyIcon(shinfo.hIcon);
                    return CreateBitmapSourceFromBitmap(bitmap);
                }
                else if (!File.Exists(_path))//ファイルが存在しない場合は代替えアイコン
                {
                    // A path that is not flagged as a folder and is not an existing file gets the
                    // icon2 resource without calling the shell.
                    return CreateBitmapSourceFromBitmap(Properties.Resources.icon2.ToBitmap());
                }
                else//実際のファイルの場合はアイコン取得
                {
                    try
                    {
                        string f, arg0;
                        SHFILEINFO shinfo;
                        System.Drawing.Icon icon;
                        // Mode 1 shows the icon of the program tied to the file instead of the
                        // file's own icon; when no program path can be cut out, icon1 is used.
                        if (_mode == 1)//DriveModeの場合
                        {
                            f = CCommon.GetAppFile(_path);
                            arg0 = GetArg0(f);//exeファイル名だけ取り出す
                            if (arg0 != "")
                            {
                                //exeファイルのアイコン取得
                                shinfo = new SHFILEINFO();
                                SHGetFileInfo(arg0, 0, ref shinfo, (uint)Marshal.SizeOf(shinfo), SHGFI_ICON);
                                icon = System.Drawing.Icon.FromHandle(shinfo.hIcon);
                                Bitmap bitmap = icon.ToBitmap();
                                DestroyIcon(shinfo.hIcon);
                                return CreateBitmapSourceFromBitmap(bitmap);
                            }
                            else
                            {
                                return CreateBitmapSourceFromBitmap(Properties.Resources.icon1.ToBitmap());
                            }
                        }
                        else
                        {
                            shinfo = new SHFILEINFO();
                            SHGetFileInfo(_path, 0, ref shinfo, (uint)Marshal.SizeOf(shinfo), SHGFI_ICON);
                            icon = System.Drawing.Icon.FromHandle(shinfo.hIcon);
                            Bitmap bitmap = icon.ToBitmap();
                            DestroyIcon(shinfo.hIcon);
                            return CreateBitmapSourceFromBitmap(bitmap);
                        }
                    }
                    catch
                    {
                        // Any exception while getting or converting the icon falls back to icon2.
                        return CreateBitmapSourceFromBitmap(Properties.Resources.icon2.ToBitmap());
                    }
                }
            }
        }
        public bool IsDirectory
        {
            get { return _IsDirectory; }
        }
        public string Path
        {
            get { return _path; }
        }
        public FileData(string path, bool IsDirectory, int mode)
        {
            _path = path;
            _IsDirectory = IsDirectory;
            _mode = mode;

            try
            {
                // If reading the name or FileInfo throws, Name falls back to the full path, and
                // size and date keep their defaults.
                this.Name = System.IO.Path.GetFileName(path);
                if (!IsDirectory)
                {
                    FileInfo fnfo = new FileInfo(path);
                    // This rounds up to whole kilobytes: 1 byte gives (1+1023)/1024 = 1, 1025
                    // bytes gives 2, and an empty file gives 0.
                    _Size = (int)((fnfo.Length + 1023) / 1024);
                    _Date = fnfo.LastWriteTime;
                }
            }
            catch { Name = path; }

            //ファイルタイプ取得
            SHFILEINFO info = new SHFILEINFO();
            // The buffers are pre-filled with NUL characters; this call runs for folders too, so
            // both kinds get the shell type name as Kind.
            info.szDisplayName = new string(Convert.ToChar(0), 260);
            info.szTypeName = new string(Convert.ToChar(0), 80);
            SHGetFileInfo(_path, 0, ref info, (uint)Marshal.SizeOf(info), SHGFI_TYPENAME);
            _Kind = info.szTypeName;
        }
        //Bitmapの変換用
        private BitmapSource CreateBitmapSourceFromBitmap(Bitmap bitmap)
        {
            // The method takes over the bitmap, and the using block disposes it. Decoding the PNG
            // with OnLoad caching lets the stream close. Freeze makes the image usable across
            // threads. Returns null if encoding or decoding fails.
            if (bitmap == null)
                return null;

            using (bitmap)
            using (System.IO.MemoryStream stream = new System.IO.MemoryStream())
            {
                try
                {
                    bitmap.Save(stream, System.Drawing.Imaging.ImageFormat.Png);
                    stream.Seek(0, System.IO.SeekOrigin.Begin);
                    var bitmapDecoder = BitmapDecoder.Create(stream, BitmapCreateOptions.PreservePixelFormat, BitmapCacheOption.OnLoad);
                    var writeable = new WriteableBitmap(bitmapDecoder.Frames.Single());
                    writeable.Freeze();
                    return writeable;
                }
                catch (Exception)
                {
                    return null;
                }
            }
        }

        public string ChengeName(string newName)
        {
            return "新しい名前";
        }
        public string NewFolder()
        {
            return "新しいフォルダー名";
        }
        public void EditFile()
        {
        }

		private string GetArg0(string arg)
		{
			string arg0 = "";
			// Cuts a command line after the first ".exe" and removes quotes: "C:\App\a.exe" "%1"
			// gives C:\App\a.exe. Returns an empty string when ".exe" is absent or at position 0,
			// or when the program is rundll32.exe.
			int ns = arg.IndexOf(".exe", StringComparison.OrdinalIgnoreCase);
			if (ns > 0)
			{
				ns += 4;
				arg0 = arg.Substring(0, ns);
				arg0 = arg0.Replace("\"", "");
				string s = System.IO.Path.GetFileName(arg0);
				if (string.Compare(s, "rundll32.exe", true) == 0)
					return "";
			}
			return arg0;
		}
	}
}

/*
 * Builds the list of file types offered for new files from the ShellNew registry entries. The
 * constructor first collects an item for each extension key under HKEY_CLASSES_ROOT whose ShellNew
 * key has a FileName or NullFile value. It then resolves template paths and display names. Items
 * stay in m_Items in registry key order.
 */
using System;
using System.IO;
using System.Text;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using Microsoft.Win32;

namespace belneNo
{
	public class wbFileNewItem
	{
		[DllImport("advapi32.dll", EntryPoint = "RegEnumKeyEx")]
		private static extern int RegEnumKeyEx(UIntPtr hkey, uint index, StringBuilder lpName, ref uint lpcbName, IntPtr reserved, IntPtr lpClass, IntPtr lpcbClass, out long lpftLastWriteTime);

		public List<FileNewItem> m_Items = new List<FileNewItem>();

		public wbFileNewItem()
		{
			GetList();
			SetData();
		}

		private void GetList()
		{
			RegistryKey rk1 = Registry.ClassesRoot;
			string[] names = rk1.GetSubKeyNames();
			foreach (string ext in names)
			{
				// Keys starting with a dot are extensions; .lnk, .jnt and .library-ms are excluded
				// by name.
				if (ext.StartsWith(".") && ext != ".lnk" && ext != ".jnt" && ext != ".library-ms" )
				{
					RegistryKey rk2 = Registry.ClassesRoot.OpenSubKey(ext);
					if (rk2 == null)
						continue;

					string key = (string)rk2.GetValue(string.Empty);
					rk2.Close();

					// ShellNew is looked up under ext\key first, and under the extension itself
					// only when that key is absent: for .txt with default value txtfile,
					// .txt\txtfile\ShellNew is tried before .txt\ShellNew.
					string path2 = string.Format("{0}\\{1}\\ShellNew", ext, key);
					rk2 = Registry.ClassesRoot.OpenSubKey(path2);
					if (rk2 != null)
					{
						bool enable = false;
						string param = (string)rk2.GetValue("FileName");
						// FileName names a template and NullFile asks for an empty file; either
						// one enables the item, and a missing FileName is stored as an empty
						// string.
						if (param == null)
							param = "";
						else
							enable = true;

						string noTemp = (string)rk2.GetValue("NullFile");
						if (noTemp != null)
							enable = true;

						rk2.Close();

						if (enable)
						{
							m_Items.Add(new FileNewItem(ext, key, param));
						}
					}
					else
					{
						path2 = string.Format("{0}\\ShellNew", ext);
						rk2 = Registry.ClassesRoot.OpenSubKey(path2);
						if (rk2 != null)
						{
							bool enable = false;
							string param = (string)rk2.GetValue("FileName");
							if (param == null)
								param = "";
							else
								enable = true;

							string noTemp = (string)rk2.GetValue("NullFile");
							if (noTemp != null)
								enable = true;

							rk2.Close();

							if (enable)
							{
								// The item keeps key even when ShellNew sits directly under the
								// extension, so SetData can still look up its name.
								m_Items.Add(new FileNewItem(ext, key, param));
							}
						}
					}
				}
			}
		}

		private void SetData()
		{
			string winPath    = Environment.GetFolderPath(Environment.SpecialFolder.Windows);
			string commonTemp = Environment.GetFolderPath(Environment.SpecialFolder.CommonTemplates);
			string userTemp   = Environment.GetFolderPath(Environment.SpecialFolder.Templates);

			foreach (var item in m_Items)
			{
				// FileName is searched in user Templates, common Templates, Windows\ShellNew, then
				// as given. Example: "x.docx" found in user Templates becomes that full path.
				// _TemplateReady is false only when FileName is set and no file is found.
				if (item._param != "")
				{
					string tmp = string.Format("{0}\\{1}", userTemp, item._param);
					if (File.Exists(tmp))
					{
						item._TemplateReady = true;
						item._param = tmp;
					}
					else
					{
						tmp = string.Format("{0}\\{1}", commonTemp, item._param);
						if (File.Exists(tmp))
						{
							item._TemplateReady = true;
							item._param = tmp;
						}
						else
						{
							tmp = string.Format("{0}\\ShellNew\\{1}", winPath, item._param);
							if (File.Exists(tmp))
							{
								item._TemplateReady = true;
								item._param = tmp;
							}
							else
							{
								tmp = item._param;
								if (File.Exists(tmp))
								{
									item._TemplateReady = true;
								}
								else
								{
									item._TemplateReady = false;
								}
							}
						}
					}
				}
				else
				{
					// An item without FileName creates an empty file and counts as ready.
					item._TemplateReady = true;
				}

				string ext = item._ext;
				// .txt and .bmp get fixed Japanese names; other items take the default value of
				// their type key and keep an empty name if it has none.
				if (ext == ".txt")
				{
					item._Name = "テキスト ドキュメント";
				}
				else if (ext == ".bmp")
				{
					item._Name = "ビットマップ イメージ";
				}
				else
				{
					string path2 = item._key;
					// A null key skips the registry lookup.
					RegistryKey rk2 = path2 != null ? Registry.ClassesRoot.OpenSubKey(path2) : null;
					if (rk2 != null)
					{
						string type = (string)rk2.GetValue(string.Empty);
						rk2.Close();
						if (type != null)
							item._Name = type;
					}
				}
			}
		}
	}

	public class FileNewItem
	{
		public string _ext;
		public string _key;
		public string _param;
		public string _Name = "";
		public bool _TemplateReady;

		public FileNewItem(string ext, string key, string param)
		{
			_ext = ext;
			_key = key;
			_param = param;
		}
	}
}

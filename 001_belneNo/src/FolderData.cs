/*
 * Holds the entries of one directory as an observable list of FileData. SetPath clears the list,
 * adds the files and then the subfolders of a path, and sorts the result by name. Because the sort
 * compares only names, files and folders end up mixed together.
 */
using System;
using System.IO;
using System.Windows;

using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace belneNo
{
	//--------------------------------------------
	//	ファイルデータ
	//--------------------------------------------
	public class FolderData : ObservableCollection<FileData>
	{
		int _execMode;

		//---------------------------
		//	コンストラクタ
		//---------------------------
		public FolderData(int mode)
		{
			_execMode = mode;
		}

		//-------------------------------
		//	ソート
		//-------------------------------
		private void Sort()
		{
			// ArrayList.Adapter sorts the collection in place through its IList interface, and
			// ItemComparer orders by Name with a culture-sensitive string comparison.
			ArrayList.Adapter(this).Sort(new ItemComparer());
		}

		//-------------------------------
		//	パス指定
		//-------------------------------
		public void SetPath(string path, bool hide = false)
		{
			Clear();
			// A path that does not exist leaves the list empty.
			if (Directory.Exists(path) == false)
				return;

			foreach (string str in Directory.GetFiles(path))
			{
				FileInfo fi = new FileInfo(str);
				// Entries with the System or Hidden attribute are added only when hide is true.
				if ((fi.Attributes & FileAttributes.System) == FileAttributes.System || (fi.Attributes & FileAttributes.Hidden) == FileAttributes.Hidden)
				{
					if (hide == true)
						Add(new FileData(str , false, _execMode));
				}
				else
					Add(new FileData(str , false, _execMode));
			}
			foreach (string str in Directory.GetDirectories(path))
			{
				// FileInfo is used on a folder path here too; only its Attributes are read.
				FileInfo di = new FileInfo(str);
				if ((di.Attributes & FileAttributes.System) == FileAttributes.System || (di.Attributes & FileAttributes.Hidden) == FileAttributes.Hidden)
				{
					if (hide == true)
						Add(new FileData(str , true , _execMode));
				}
				else
					Add(new FileData(str , true , _execMode));
			}
			Sort();
		}
	}

	//--------------------------------------------
	//	ファイルデータソート
	//--------------------------------------------
	public class ItemComparer : IComparer
	{
		int IComparer.Compare(object x, object y)
		{
			FileData item_x = x as FileData;
			FileData item_y = y as FileData;

			return string.Compare(item_x.Name, item_y.Name);
		}
	}
}

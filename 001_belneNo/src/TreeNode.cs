/*
 * Wraps one directory for a tree view. Label is the directory name, and Children lists its
 * subfolders that are neither hidden nor system, each as a new TreeNode.
 */
using System;
using System.IO;
using System.Windows;

using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace belneNo
{
	public class TreeNode
	{
		public readonly DirectoryInfo di;
		
		public TreeNode(string path)
		{
			this.di = new DirectoryInfo(path);
		}

		public string Label { get { return di.Name; } }

		public IEnumerable<TreeNode> Children
		{
			get
			{
				// Children is rebuilt on every read, and if enumeration throws, for example when
				// access is denied, it returns null instead of an empty list.
				try {
					var enames = new List<string>();  
					var names = Directory.EnumerateDirectories(di.FullName);
					foreach (string s in names)
					{
						DirectoryInfo di = new DirectoryInfo(s);
						if ((di.Attributes & FileAttributes.Hidden) != FileAttributes.Hidden && (di.Attributes & FileAttributes.System) != FileAttributes.System)
						{
							enames.Add(s);
						}
					}
					return enames.Select(s => new TreeNode(s));
				} catch (Exception) {
					return null;
				}
			}
		}
	}
}

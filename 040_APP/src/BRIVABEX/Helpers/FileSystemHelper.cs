using System;
using System.IO;
using Microsoft.Win32;

namespace BRIVABEX.Helpers
	{
	internal class FileSystemHelper
		{
		internal FileSystemHelper()
			{
			
			}
	
		internal static string CleanAbsolutePath(string path)
			{
			//assume the path is absolute path 
			path = path.Trim();
			string newpath = path.Replace("/","\\"); // to use single \ for path
			bool local_netpath=false;
			bool remote_netpath=false;
			if(newpath[1] == ':')
				local_netpath = true;
			else
				{
				if(newpath.StartsWith(@"\\"))
					remote_netpath = true;
				}
			if((local_netpath == false) && (remote_netpath == false))
				return ""; // it is neither a local net path or remote path
			string p = CleanRelativePath(path);
			if(remote_netpath)
				p = p.Substring(0,1) + p;
			return p;

			}

		internal static string CleanRelativePath(string path) 
			{
			string newpath="";

			path = path.Trim();
			bool sbase=false;
			foreach(char c in path)
				{
				if((c == '/') || (c =='\\'))
					{
					if(sbase == true) continue;
					sbase = true;
					}
				else
					sbase = false;
				newpath += c.ToString();
				}
			return newpath;
			}

		internal static void GetPathInfo(string fullpath, out string folderpath, out string filename)
			{
			//		Input											Output
			// fullpath = "C:/a/b/c/data.bmp" -> folderpath = "C:/a/b/c"  filename= "data.bmp"
			// fullpath = "c:/a/b/c" -> folderpath = "c:/a/b"  filename= "c"
			folderpath = "";
			filename="";
			try
				{
				if(fullpath.Length <= 0)
					return;
				int a = fullpath.LastIndexOf("/");
				int b = fullpath.LastIndexOf(@"\");
				if( (a <0) && (b < 0))
					return;
				int pos = a;
				if(b > a) pos = b;
				folderpath = fullpath.Substring(0,pos);
				if(pos < fullpath.Length)
					filename = fullpath.Substring(pos+1);
				
				}
			catch
				{
				}
			return;

			}
		internal static string AppendSuffixToFileName(string fullpath, string filename_suffix)
			{
			string new_fullpath="";
			int pos = fullpath.LastIndexOf(".");
			int lastslash = fullpath.Replace("/","\\").LastIndexOf("\\");
			if(pos > lastslash)
				{
				new_fullpath = fullpath.Substring(0,pos) ;
				new_fullpath += filename_suffix;
				new_fullpath += fullpath.Substring(pos);
				}
			else
				new_fullpath = fullpath + filename_suffix;
			return new_fullpath;
			}

		internal static string ReplaceExtension(string filename, string new_extension)
			{
			string temp_str = filename.Replace("/","\\");
			int dot_pos = temp_str.LastIndexOf(".");
			int slash_pos = temp_str.LastIndexOf(@"\");
			if(dot_pos <= slash_pos )
				return filename + new_extension;
			else
				return filename.Substring(0,dot_pos) + new_extension;
			}


		internal static string FindFile(string folderpath, string filename)
			{
			try
				{
				DirectoryInfo di = new DirectoryInfo(folderpath);
				string fpath;
				fpath = di.FullName + System.IO.Path.DirectorySeparatorChar + filename;
				if(File.Exists(fpath))
					{
					return fpath;
					}
				foreach(DirectoryInfo sub_di in di.GetDirectories())
					{
					fpath = FindFile(sub_di.FullName, filename);
					if(fpath.Length > 0) 
						{
						return fpath;
						}
					}
				return "";
				}
			catch
				{
				}
			return "";
			}

	


		
		/// <summary>
		/// The project folder of a path: the first folder, from the path's own up, that holds a
		/// sub folder named marker; the path itself, unchanged, when none does.
		/// </summary>
		internal static string GetProjectRoot(string path, string marker)
			{
			try
				{
				DirectoryInfo folder = Directory.Exists(path) ? new DirectoryInfo(path) : new FileInfo(path).Directory;
				for (; folder != null; folder = folder.Parent)
					{
					if (Directory.Exists(Path.Combine(folder.FullName, marker)))
						{
						return folder.FullName;
						}
					}
				}
			catch
				{
				}
			return path;
			}
		}
	}

using System;
using System.IO;
using System.Diagnostics;
using System.Windows.Forms;
using System.Reflection;

namespace BRIVABEX.Helpers
	{
	internal class AssemblyHelper
		{
		internal AssemblyHelper()
			{
			}

		internal static void SaveEmbeddedResource( string embeddedResourceName, string filepath )
			{
			try
				{
				AssemblyHelper ahelper=new AssemblyHelper();
				Assembly assm=ahelper.GetAssembly();

				foreach(string s in assm.GetManifestResourceNames() )
					{
					if( s.ToUpper() == embeddedResourceName.ToUpper() )
						{
						Stream strm = assm.GetManifestResourceStream( s );
						BinaryReader binr = new BinaryReader( strm );
						FileStream fstrm = new FileStream( filepath, System.IO.FileMode.Create );
						BinaryWriter binw=new BinaryWriter( fstrm );

						binw.Write( binr.ReadBytes( (int)strm.Length ) );
						binw.Flush();
						binw.Close();
						fstrm.Close();
						binr.Close();
						strm.Close();
	
						return;
						}
					}
				}
			catch
				{
				}	
			}

		internal static string GetEmbeddedResource(string embeddedResourceName)
			{
			try
				{
				AssemblyHelper ahelper=new AssemblyHelper();
				Assembly assm = ahelper.GetAssembly();
				string[] names = assm.GetManifestResourceNames();
				foreach(string s in names)
					{
					if( s.ToUpper() == embeddedResourceName.ToUpper())
					{
						Stream strm = assm.GetManifestResourceStream( s);
						StreamReader sread = new StreamReader(strm);
						string strm_contents = sread.ReadToEnd();
						sread.Close();
						strm.Close();

						return strm_contents;
						}
					}
				}
			catch
				{
				}
			return "";
			}

		internal static void RunProgram(string program, string arguments,bool wait_for_exit)
			{
			System.Diagnostics.Process process=new System.Diagnostics.Process();
			process.EnableRaisingEvents = false;
			process.StartInfo.FileName = program;
			process.StartInfo.Arguments= arguments;
			process.Start();
			if(wait_for_exit) 
				process.WaitForExit();
			}

		internal static string GetAssemblyFolderPath(string assembly_name)
			{
			string folderpath="";

			foreach(Assembly a in AppDomain.CurrentDomain.GetAssemblies())
				{
				AssemblyName an=a.GetName();
				if(an.Name.ToUpper() == assembly_name.ToUpper())
					{
					try
						{
						string url = new Uri(an.CodeBase).LocalPath;
						FileInfo fi=new FileInfo(url);
						folderpath = fi.DirectoryName;
						}
					catch
						{
						}
					break;
					}
				}

			return folderpath;
			}

		internal Assembly GetAssembly()
			{
			return this.GetType().Assembly ;
			}
		
		}
	}

/*
 * Reads resources embedded in the assembly that defines AssemblyHelper, either copying one to a
 * file as raw bytes or returning it as text, and matches resource names case-insensitively by
 * upper-casing both sides. It also starts external processes, optionally blocking until they exit,
 * and finds the folder of a loaded assembly by its simple name. The resource and folder lookups
 * catch all exceptions, so failure shows up only as no file written or an empty result.
 */
using System;
using System.Reflection;
using System.Diagnostics;
using System.IO;

namespace BRIVABEX.Helpers
{
	internal class AssemblyHelper
	{
		internal AssemblyHelper ()
		{
		}

		internal static void
		SaveEmbeddedResource (string embeddedResourceName, string filepath)
		{
			try
			{
				// An instance is needed because GetAssembly is an instance method, and GetType
				// there resolves to the assembly that holds this class.
				AssemblyHelper assemblyHelper = new AssemblyHelper();
				Assembly assembly = assemblyHelper.GetAssembly();
				string[] sResNames = assembly.GetManifestResourceNames();
				foreach (string sResName in sResNames)
				{
					if (sResName.ToUpper() == embeddedResourceName.ToUpper())
					{
						Stream stream = assembly.GetManifestResourceStream(sResName);
						BinaryReader iInput = new BinaryReader(stream);
						FileStream oOutput = new FileStream(filepath, FileMode.Create);
						BinaryWriter oWriter = new BinaryWriter(oOutput);

						// The whole resource is read in a single call; the int cast limits this to
						// streams shorter than int.MaxValue bytes.
						oWriter.Write(iInput.ReadBytes((int) stream.Length));
						oWriter.Flush();
						oWriter.Close();
						oOutput.Close();
						iInput.Close();
						stream.Close();

						// Only the first matching name is written; if no name matches, no file is
						// created.
						return; 
					}

				}
			}
			catch { }

		}

		internal static string
		GetEmbeddedResource(string embeddedResourceName)
		{
			try
			{
				AssemblyHelper assemblyHelper = new AssemblyHelper();
				Assembly assembly = assemblyHelper.GetAssembly();
				string[] sResNames = assembly.GetManifestResourceNames();

				foreach (string sResName in sResNames)
				{
					if (sResName.ToUpper() == embeddedResourceName.ToUpper())
					{
						Stream stream = assembly.GetManifestResourceStream(sResName);
						StreamReader sr = new StreamReader(stream);
						string embeddedResource = sr.ReadToEnd();
						sr.Close();
						stream.Close();
						return embeddedResource;
					}
				}
			}
			catch { }
			// Reached when no resource name matches or any read step throws.
			return "";
		}

		internal static void
		RunProgram (string program, string arguments, bool wait_for_exit)
		{
			Process process = new Process();
			process.EnableRaisingEvents = false;
			process.StartInfo.FileName = program;
			process.StartInfo.Arguments = arguments;
			process.Start();
			if (wait_for_exit)
			{
				// Without this wait the method returns as soon as the process has started.
				process.WaitForExit();
			}
		}

		internal static string
		GetAssemblyFolderPath(string assembly_name)
		{
			string asm_folder_path = "";
			Assembly[] assemblies = AppDomain.CurrentDomain.GetAssemblies();
			foreach (Assembly assembly in assemblies)
			{
				AssemblyName assembly_name_obj = assembly.GetName();
				if (assembly_name_obj.Name.ToUpper() == assembly_name.ToUpper())
				{
					try
					{
						// CodeBase is a file URI, and LocalPath turns it into a file system path.
						string code_base = new Uri(assembly_name_obj.CodeBase).LocalPath;// returns the dll file path name
						FileInfo file_info = new FileInfo(code_base);
						asm_folder_path = file_info.DirectoryName;
					}
					catch { }
					// The loop stops at the first name match even if the path conversion failed,
					// leaving the result empty.
					break;
				}
			}
			return asm_folder_path;
		}

		internal Assembly
		GetAssembly()
		{
			return GetType().Assembly;
		}
	}
}

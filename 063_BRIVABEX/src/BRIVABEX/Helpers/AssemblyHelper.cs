/*
 * Static helpers that read manifest resources from the assembly that defines AssemblyHelper, start
 * external processes, and find the folder of a loaded assembly. Resource lookup matches names
 * ignoring case and uses the first match. Errors are swallowed, so a failed save gives the caller
 * no signal and a failed read returns "".
 */
using System;
using System.Reflection;
using System.IO;
using System.Diagnostics;

namespace BRIVABEX.Helpers
{
    internal class AssemblyHelper
    {
        internal AssemblyHelper()
        {
        }

        internal static void SaveEmbeddedResource(string embeddedResourceName, string filepath)
        {
            try
            {
                AssemblyHelper h = new AssemblyHelper();
                Assembly asm = h.GetAssembly();

                string[] resourceNames = asm.GetManifestResourceNames();
                foreach (string resourceName in resourceNames)
                {
                    // Compared upper-cased, so "app.Data.XML" matches "App.data.xml".
                    if (resourceName.ToUpper() == embeddedResourceName.ToUpper())
                    {
                        Stream reader = asm.GetManifestResourceStream(resourceName);
                        BinaryReader br = new BinaryReader(reader);

                        // FileMode.Create overwrites any existing file at filepath.
                        FileStream fs = new FileStream(filepath, FileMode.Create);
                        BinaryWriter bw = new BinaryWriter(fs);
                        // The whole resource is read in one call, with its length cast to int.
                        bw.Write(br.ReadBytes((int)reader.Length));
                        bw.Flush();
                        bw.Close();
                        fs.Close();
                        br.Close();
                        reader.Close();

                        return;
                    }
                }
            }
            catch { }
        }

        internal static string GetEmbeddedResource(string embeddedResourceName)
        {
            try
            {
                AssemblyHelper h = new AssemblyHelper();
                Assembly asm = h.GetAssembly();

                string[] resourceNames = asm.GetManifestResourceNames();
                foreach (string resourceName in resourceNames)
                {
                    if (resourceName.ToUpper() == embeddedResourceName.ToUpper())
                    {
                        Stream reader = asm.GetManifestResourceStream(resourceName);
                        StreamReader sr = new StreamReader(reader);
                        string s = sr.ReadToEnd();
                        sr.Close();
                        reader.Close();

                        return s;
                    }
                }
            }
            catch { }

            // Reached when no resource name matches or reading fails.
            return "";
        }


        /// <summary>
        /// With wait_for_exit true this blocks until the started program ends; otherwise it returns
        /// as soon as the process starts. Start failures are not caught here.
        /// </summary>
        internal static void RunProgram(string program, string arguments, bool wait_for_exit)
        {
            Process proc = new Process();
            proc.EnableRaisingEvents = false;
            proc.StartInfo.FileName = program;
            proc.StartInfo.Arguments = arguments;
            proc.Start();
            if (wait_for_exit)
            {
                proc.WaitForExit();
            }
        }

        internal static string GetAssemblyFolderPath(string assembly_name)
        {
            string d = "";

            // Only assemblies already loaded into the current AppDomain are searched. The first
            // case-insensitive name match ends the loop, even if its path can't be read.
            foreach (Assembly a in AppDomain.CurrentDomain.GetAssemblies())
            {
                AssemblyName n = a.GetName();
                if (n.Name.ToUpper() == assembly_name.ToUpper())
                {
                    try
                    {
                        // CodeBase is a file URI; LocalPath turns it into a file system path,
                        // whose DirectoryName is returned.
                        string codebase = new Uri(n.CodeBase).LocalPath;

                        FileInfo f = new FileInfo(codebase);
                        d = f.DirectoryName;
                    }
                    catch { }
                    break;
                }
            }

            // "" when no loaded assembly matches.
            return d;
        }

        internal Assembly GetAssembly()
        {
            return this.GetType().Assembly;
        }


    }
}

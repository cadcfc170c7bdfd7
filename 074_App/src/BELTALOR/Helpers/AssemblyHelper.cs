/*
 * Reads manifest resources embedded in the assembly that defines AssemblyHelper, either copying
 * one byte-for-byte to a file or returning it as text. It also starts external processes and finds
 * the folder that an already-loaded assembly was loaded from. Resource and assembly names are
 * matched case-insensitively by upper-casing both sides, and the first match wins. The resource
 * and folder lookups swallow their failures, so a caller gets an unwritten file, an empty string
 * or an empty path instead of an exception.
 */
using System;
using System.IO;
using System.Reflection;

namespace BELTALOR.Helpers
{
    class AssemblyHelper
    {
        internal AssemblyHelper()
        {

        }

        internal static void SaveEmbeddedResource(string embeddedResourceName, string filepath)
        {
            try
            {
                // A throwaway instance is needed only because GetAssembly is an instance method;
                // GetType on it yields the assembly that defines AssemblyHelper.
                AssemblyHelper me = new AssemblyHelper();

                var asm = me.GetAssembly();
                string[] names = asm.GetManifestResourceNames();
                foreach (string n in names)
                {
                    if (n.ToUpper() == embeddedResourceName.ToUpper())
                    {
                        var output_stream = asm.GetManifestResourceStream(n);

                        BinaryReader br = new BinaryReader(output_stream);

                        // FileMode.Create overwrites any existing file at filepath.
                        FileStream fs = new FileStream(filepath, FileMode.Create);
                        BinaryWriter bw = new BinaryWriter(fs);

                        // Reads the whole resource in one call, sized by the stream's length.
                        bw.Write(br.ReadBytes((int)output_stream.Length));
                        bw.Flush(); //clears the buffer
                        bw.Close(); //close the file
                        fs.Close(); //close the file
                        br.Close();
                        output_stream.Close();
                        break;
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
                AssemblyHelper me = new AssemblyHelper();

                var asm = me.GetAssembly();

                string[] names = asm.GetManifestResourceNames();
                foreach (string n in names)
                {
                    if (n.ToUpper() == embeddedResourceName.ToUpper())
                    {
                        var output_stream = asm.GetManifestResourceStream(n);
                        var sr = new StreamReader(output_stream);
                        string txt = sr.ReadToEnd();
                        sr.Close();
                        output_stream.Close();
                        return txt;
                    }
                }
            }
            catch
            {

            }
            // Reached when no resource name matches or reading threw, so a missing resource and an
            // empty one look the same to the caller.
            return "";
        }

        /// <summary>
        /// Starts the program with the given arguments and, when wait_for_exit is true, blocks the
        /// caller until it exits; unlike the resource helpers, exceptions from Start are not caught
        /// here.
        /// </summary>
        internal static void RunProgram(string program, string arguments, bool wait_for_exit)
        {
            System.Diagnostics.Process p = new System.Diagnostics.Process();
            p.EnableRaisingEvents = false;
            p.StartInfo.FileName = program;
            p.StartInfo.Arguments = arguments;
            p.Start();
            if(wait_for_exit)
            {
                p.WaitForExit();
            }
        }

        internal static string GetAssemblyFolderPath(string assembly_name)
        {
            string codebase_path="";
            System.Reflection.Assembly[] assemblies =
 System.AppDomain.CurrentDomain.GetAssemblies();
            foreach(var assembly in assemblies)
            {
                var asm_name = assembly.GetName();
                if(asm_name.Name.ToUpper() == assembly_name.ToUpper())
                {
                    try
                    {
                        // CodeBase is a URI string, so Uri.LocalPath turns it into a file path
                        // whose DirectoryName is the folder.
                        string path = new Uri(asm_name.CodeBase).LocalPath;
                        FileInfo f = new FileInfo(path);
                        codebase_path = f.DirectoryName;
                    }
                    catch
                    {

                    }
                    // Stops at the first name match even if the path lookup threw, in which case
                    // the result stays empty.
                    break;
                }
            }

            return codebase_path;
        }
        internal Assembly GetAssembly()
        {
            return GetType().Assembly;
        }
    }
}

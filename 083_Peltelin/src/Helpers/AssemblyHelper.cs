/*
 * Reads resources embedded in the assembly that defines AssemblyHelper, and starts external
 * programs. One resource method copies a resource to a file and the other returns it as text. Each
 * builds an instance only to reach GetAssembly. Each compares names case-insensitively, acts on
 * the first match and swallows any exception. When no name matches or something fails, the save
 * returns silently and the read returns an empty string.
 */
using System;
using System.IO;
using System.Diagnostics;
using System.Reflection;
using System.Windows.Forms;

namespace Peltelin.Helpers
{
    internal class AssemblyHelper
    {
        internal AssemblyHelper()
        {
        }

        /// <summary>
        /// Saves the given embedded resource to the given target file
        /// </summary>
        internal static void SaveEmbeddedResource(string embeddedResourceName, string filepath)
        {
            try
            {
                AssemblyHelper assemblyHelper = new AssemblyHelper();
                Assembly assembly = assemblyHelper.GetAssembly();

                String[] resource_names = assembly.GetManifestResourceNames();

                foreach (String resource_name in resource_names)
                {
                    // Both names are upper-cased before comparing, so "Data.TXT" matches
                    // "data.txt".
                    if (resource_name.ToUpper() == embeddedResourceName.ToUpper())
                    {
                        Stream readStream = assembly.GetManifestResourceStream(resource_name);
                        BinaryReader reader = new BinaryReader(readStream);

                        // FileMode.Create makes a new file or truncates an existing one at
                        // filepath.
                        FileStream fs = new FileStream(filepath, FileMode.Create);
                        BinaryWriter writer = new BinaryWriter(fs);
                        // Reads the whole resource in one call, with a byte count taken from the
                        // stream length cast to int.
                        writer.Write(reader.ReadBytes((int)readStream.Length));
                        writer.Flush();
                        writer.Close();
                        fs.Close();
                        reader.Close();
                        readStream.Close();
                        // Stops after the first matching name, so later names are never examined.
                        break;
                    }
                }
            }
            catch
            {
                // Just skip it
            }
        }

        /// <summary>
        /// Retrieves the given embedded resource and returns it as a string value
        /// </summary>
        internal static string GetEmbeddedResource(string embeddedResourceName)
        {
            try
            {
                AssemblyHelper assemblyHelper = new AssemblyHelper();
                Assembly assembly = assemblyHelper.GetAssembly();

                String[] resource_names = assembly.GetManifestResourceNames();

                foreach (String resource_name in resource_names)
                {
                    if (resource_name.ToUpper() == embeddedResourceName.ToUpper())
                    {
                        Stream readStream = assembly.GetManifestResourceStream(resource_name);
                        StreamReader reader = new StreamReader(readStream);
                        // StreamReader reads UTF-8 by default, and a byte order mark at the start
                        // of the resource can switch it to another encoding.
                        string value = reader.ReadToEnd();
                        reader.Close();
                        readStream.Close();
                        return value;
                    }
                }
            }
            catch
            {
                // Just skip it
            }
            // Reached when no resource name matches or when an exception was caught above.
            return "";
        }

        /// <summary>
        /// Runs the given program using the given arguments and can optionally wait until the program exits
        /// </summary>
        internal static void RunProgram(string program, string arguments, bool wait_for_exit)
        {
            Process process = new Process();
            // With this false, the Process object does not raise its Exited event.
            process.EnableRaisingEvents = false;
            process.StartInfo.FileName = program;
            process.StartInfo.Arguments = arguments;
            process.Start();

            // When wait_for_exit is true, the caller blocks until the program exits; otherwise the
            // method returns right after the program starts.
            if (wait_for_exit)
            {
                process.WaitForExit();
            }
        }

        /// <summary>
        /// Returns the current calling assembly
        /// </summary>
        internal Assembly GetAssembly()
        {
            // Returns the assembly that defines this instance's runtime type, which is the
            // assembly containing AssemblyHelper.
            return this.GetType().Assembly;
        }
    }
}

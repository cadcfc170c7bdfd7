namespace BRIVABEX.Helpers
{
    using System;
    using System.IO;
    using System.Reflection;
    using Diagnostics = System.Diagnostics;

    /// <summary>
    /// Helper methods to interact with the Assembly core of the DNET application
    /// </summary>
    internal class AssemblyHelper
    {
        /// <summary>
        /// Default constructor
        /// </summary>
        internal AssemblyHelper()
        {
        }

        /// <summary>
        /// Method to get an embedded resource and save it to disk
        /// </summary>
        /// <param name="embeddedResourceName">Embedded resource name - input</param>
        /// <param name="filepath">File path to where embedded resource will be saved to disk - input</param>
        internal static void SaveEmbeddedResource(String embeddedResourceName, String filepath)
        {
            // Any failure, such as an unwritable path, is swallowed silently; when no resource
            // matches, no file is written.
            try
            {
                BRIVABEX.Helpers.AssemblyHelper help = new BRIVABEX.Helpers.AssemblyHelper();
                Assembly aa = help.GetAssembly();
                String[] embeddedResourceNames = aa.GetManifestResourceNames();
                foreach (String embeddedResourceString in embeddedResourceNames)
                {
                    // Resource names are compared case-insensitively, and the first match wins.
                    if (embeddedResourceString.ToUpper() == embeddedResourceName.ToUpper())
                    {
                        System.IO.Stream manifestResourceStream = aa.GetManifestResourceStream(embeddedResourceString);
                        BinaryReader b = new BinaryReader(manifestResourceStream);
                        // FileMode.Create overwrites an existing file at filepath.
                        FileStream fs = new FileStream(filepath, System.IO.FileMode.Create);
                        BinaryWriter binaryWriter = new BinaryWriter(fs);
                        // The whole resource is read into memory in one call, using the stream
                        // length cast to Int32.
                        binaryWriter.Write(b.ReadBytes((Int32)manifestResourceStream.Length));
                        binaryWriter.Flush();
                        binaryWriter.Close();
                        fs.Close();
                        b.Close();
                        manifestResourceStream.Close();
                        return;
                    }
                }
            }
            catch
            { }
            return;
        }



        /// <summary>
        /// Method to get the string of an embedded resource
        /// </summary>
        /// <param name="embeddedResourceName">Embedded resource name - input</param>
        /// <returns>String - Embedded with the given name</returns>
        internal static String GetEmbeddedResource(String embeddedResourceName)
        {
            // Returns an empty string both when the name is not found and when reading fails, so
            // callers cannot tell the two apart.
            try
            {
                BRIVABEX.Helpers.AssemblyHelper help = new BRIVABEX.Helpers.AssemblyHelper();
                Assembly assembly = help.GetAssembly();
                String[] embeddedResourceNames = assembly.GetManifestResourceNames();
                foreach (String embeddedResourceString in embeddedResourceNames)
                {
                    if (embeddedResourceString.ToUpper() == embeddedResourceName.ToUpper())
                    {
                        System.IO.Stream manifestResourceStream = assembly.GetManifestResourceStream(embeddedResourceString);
                        // StreamReader detects the encoding from a byte order mark, otherwise it
                        // assumes UTF-8.
                        StreamReader sr = new StreamReader(manifestResourceStream);
                        string s = sr.ReadToEnd();
                        sr.Close();
                        manifestResourceStream.Close();
                        return s;
                    }
                }
            }
            catch
            { }
            return "";
        }

        /// <summary>
        /// Method to run another program.
        /// </summary>
        /// <param name="program">Program to run - input</param>
        /// <param name="arguments">Program arguments - input</param>
        /// <param name="wait_for_exit">Flag indicating whether this routine wait's for the called program to exit - input</param>
        /// <remarks>
        /// The program could be any program that is installed on the users computer including other DNET applications.
        /// </remarks>
        internal static void RunProgram(String program, String arguments, Boolean wait_for_exit)
        {
            // The process is started directly with no shell options, and it is not disposed.
            Diagnostics.Process p = new Diagnostics.Process();
            p.EnableRaisingEvents = false;
            p.StartInfo.FileName = program;
            p.StartInfo.Arguments = arguments;
            p.Start();
            // Waiting blocks the calling thread until the child process exits.
            if (wait_for_exit)
            {
                p.WaitForExit();
            }
        }

        /// <summary>
        /// Method to get the path of the folder containing the input assembly
        /// </summary>
        /// <param name="assembly_name">Name of the assembly - input</param>
        /// <returns>String - Folder containing the assembly</returns>
        internal static String GetAssemblyFolderPath(String assembly_name)
        {
            String folder_path = "";
            Assembly[] assemblies = AppDomain.CurrentDomain.GetAssemblies();

            // Only assemblies already loaded into the current AppDomain are searched.
            for(int i =0; i <= assemblies.Length -1; i++)
            {
                Assembly assembly_ = assemblies[i];
                AssemblyName aname = assembly_.GetName();
                if (aname.Name.ToUpper() == assembly_name.ToUpper())
                {
                    try
                    {
                        String path = new Uri(aname.CodeBase).LocalPath;
                        System.IO.FileInfo file = new System.IO.FileInfo(path);
                        folder_path = file.DirectoryName;
                    }
                    catch
                    { }
                    // Stops at the first name match even if the path parse failed, which leaves
                    // the result as "".
                    break;
                }
            }
            return folder_path;

        }

        /// <summary>
        /// Method to return a reference to the Assembly
        /// </summary>
        /// <returns>Assembly</returns>
        internal Assembly GetAssembly()
        {
            // Uses the assembly that defines this helper, not the calling assembly.
            return this.GetType().Assembly;
        }
    }
}

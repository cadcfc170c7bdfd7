using System;
using System.IO;
using System.Reflection;

/// <summary>
/// Helper methods that are useful when dealing with assemblies.
/// </summary>
/// <remarks>None</remarks>
/// Revision history:
///  2009/04/17 - Initial
namespace BELTALOR.Helpers
{
    /// <summary>
    /// Class that provides useful functions for working with assemblies
    /// </summary>
    /// <remarks>All methods assume the calling assembly.</remarks>
    internal class AssemblyHelper
    {
        /// <summary>
        /// Default constructor
        /// </summary>
        /// <remarks>None</remarks>
        internal AssemblyHelper()
        {
        }

        #region EmbeddedResources
        /// <summary>
        /// Saves an embedded resource to disk.
        /// </summary>
        /// <param name="embeddedResourceName">Name of the resource that you want saved.</param>
        /// <param name="filepath">Path to save the resource to.</param>
        /// <remarks>None</remarks>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        internal static void SaveEmbeddedResource(string embeddedResourceName, string filepath)
        {
            // Any failure, including a missing resource or an unwritable path, is swallowed and
            // nothing is reported.
            try
            {
                // The resources are the calling part's: this class is built in a library of its own.
                Assembly assembly = Assembly.GetCallingAssembly();

                // Get a list of all assembly resources.
                string[] resource_names = assembly.GetManifestResourceNames();

                foreach (string resource_name in resource_names)
                {
                    // Resource names match without regard to case, and only the first match is
                    // written.
                    if (resource_name.ToUpper() == embeddedResourceName.ToUpper())
                    {
                        Stream resourceStream = assembly.GetManifestResourceStream(resource_name);

                        BinaryReader binaryReader = new BinaryReader(resourceStream);

                        // FileMode.Create overwrites an existing file at filepath.
                        FileStream fileStream = new FileStream(filepath, FileMode.Create);
                        BinaryWriter binaryWriter = new BinaryWriter(fileStream);

                        // The whole resource is read in one call, so its length must fit in an
                        // int.
                        binaryWriter.Write(binaryReader.ReadBytes((int)resourceStream.Length));

                        binaryWriter.Flush();

                        binaryWriter.Close();

                        fileStream.Close();

                        binaryReader.Close();

                        resourceStream.Close();

                        break;
                    }
                }
            }
            catch
            {
                // Do nothing on error.
            }
        }

        /// <summary>
        /// Gets the requested embedded resource as a string.
        /// </summary>
        /// <param name="embeddedResourceName">Name of the resource you want.</param>
        /// <returns>String representing the embedded resource.</returns>
        /// <remarks>None</remarks>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        internal static string GetEmbeddedResource(string embeddedResourceName)
        {
            try
            {
                // The resources are the calling part's: this class is built in a library of its own.
                Assembly assembly = Assembly.GetCallingAssembly();

                // Get a list of all assembly resources.
                string[] resource_names = assembly.GetManifestResourceNames();

                foreach (string resource_name in resource_names)
                {
                    // Lookup ignores case; the first resource whose name matches is returned.
                    if (resource_name.ToUpper() == embeddedResourceName.ToUpper())
                    {
                        Stream resourceStream = assembly.GetManifestResourceStream(resource_name);

                        StreamReader streamReader = new StreamReader(resourceStream);

                        string temp = streamReader.ReadToEnd();

                        streamReader.Close();

                        resourceStream.Close();

                        return temp;
                    }
                }
            }
            catch
            {
                // Do nothing on error.
            }
            // An empty string is returned both when no resource matches and when reading fails, so
            // callers cannot tell these apart.
            return "";
        }
        #endregion

        #region OS
        /// <summary>
        /// Launch a program.
        /// </summary>
        /// <param name="program">The program you want to launch</param>
        /// <param name="arguments">Fully qualified arguments passed to the program.</param>
        /// <param name="wait_for_exit">True to wait for program, False to launch and not wait.</param>
        /// <remarks>None</remarks>
        internal static void RunProgram(string program, string arguments, bool wait_for_exit)
        {

            System.Diagnostics.Process proc = new System.Diagnostics.Process();

            proc.EnableRaisingEvents = false;

            proc.StartInfo.FileName = program;
            proc.StartInfo.Arguments = arguments;

            proc.Start();
            
            // Without waiting, the method returns as soon as the process starts.
            if( wait_for_exit )
            {
                proc.WaitForExit();
            }

        }
        #endregion

        #region Application

        /// <summary>
        /// Gets the path to the folder that the assembly is located in.
        /// </summary>
        /// <param name="assembly_name">Name of the loaded assembly that you want the path to.</param>
        /// <returns>String containing path to folder.</returns>
        /// <remarks>None</remarks>
        internal static string GetAssemblyFolderPath(string assembly_name)
        {
            string result = "";

            Assembly[] assemblies = System.AppDomain.CurrentDomain.GetAssemblies();

            foreach (Assembly assembly in assemblies)
            {
                System.Reflection.AssemblyName an = assembly.GetName();
                // Assembly names are compared without regard to case, and only the first loaded
                // match is used.
                if (an.Name.ToUpper() == assembly_name.ToUpper())
                {
                    try
                    {
                        // Resolve the code base URI to a local file path.
                        string filepath = new Uri(an.CodeBase).LocalPath;

                        FileInfo file = new FileInfo(filepath);
                        result = file.DirectoryName;
                    }
                    catch
                    {
                        // Do nothing on error.
                    }

                    // The loop stops at the first name match even if reading its path failed,
                    // leaving the result empty.
                    break;
                }
            }

            return result;
        }

        /// <summary>
        /// Helper method for when you need the actual Assembly object.
        /// Since we are using static methods we cannot use the reflection methods normally.
        /// </summary>
        /// <returns>Assembly object for the executing assembly.</returns>
        /// <remarks>None</remarks>
        internal Assembly GetAssembly()
        {
            // The type's assembly is the one holding this class: the helper library, which sits
            // beside the part that uses it.
            return this.GetType().Assembly;
        }
        #endregion
    }
}

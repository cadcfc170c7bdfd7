using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;

namespace Bentley.Services.Core.PlugInSystem
{
    /// <summary>
    /// Represents a dictionary of plug-in objects
    /// </summary>
    public class PlugInDictionary<T> : Dictionary<string, T> where T : PlugInBase
    {
        /// <summary>
        /// Fills the plug-in dictionary based on the files that match a supplied criteria
        /// </summary>
        /// <param name="directoryInfo">The search directory</param>
        /// <param name="fileFilter">The file pattern to match files against</param>
        /// <param name="searchOption">Specifies whether to search subdirectories</param>
        public void Fill(DirectoryInfo directoryInfo, string fileFilter, SearchOption searchOption)
        {
            if (directoryInfo == null) throw new ArgumentNullException("directoryInfo");
            if (fileFilter == null) throw new ArgumentNullException("fileFilter");

            if (directoryInfo.Exists)
            {
                Fill(directoryInfo.GetFiles(fileFilter, searchOption));
            }
        }

        /// <summary>
        /// Fills the plug-in dictionary based on the files that match a supplied criteria
        /// </summary>
        /// <param name="directoryInfo">The search directory</param>
        /// <param name="searchOption">Specifies whether to search subdirectories</param>
        public void Fill(DirectoryInfo directoryInfo, SearchOption searchOption)
        {
            if (directoryInfo == null) throw new ArgumentNullException("directoryInfo");

            if (directoryInfo.Exists)
            {
                Fill(directoryInfo.GetFiles("*.dll", searchOption));
            }
        }

        /// <summary>
        /// Fills the plug-in dictionary from the current directory.
        /// </summary>
        public void Fill()
        {
            // Searches the folder containing the executing assembly, including its subfolders, for
            // *.dll files.
            string directory = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
            if (directory != null)
                Fill(new DirectoryInfo(directory));
        }

        /// <summary>
        /// Searches the given directory for suitable assemblies and creates a dictionary 
        /// of valid plug-ins against their internal names. 
        /// </summary>
        /// <param name="directoryInfo">A <see cref="DirectoryInfo"/> object containing details of the search directory</param>
        public void Fill(DirectoryInfo directoryInfo)
        {
            if (directoryInfo == null) throw new ArgumentNullException("directoryInfo");

            Fill(directoryInfo, SearchOption.AllDirectories);
        }

        /// <summary>
        /// Attempts to fill the dictionary with objects that descend from <see cref="PlugInBase"/>
        /// </summary>
        /// <param name="files">Files to search for plug-ins</param>
        public void Fill(IEnumerable<FileInfo> files)
        {
            // Every matching public, concrete class in each file is instantiated through its
            // parameterless constructor and stored under its InternalPlugInName. Files that cannot
            // be loaded or inspected are skipped without any error.
            if (files == null) throw new ArgumentNullException("files");
            
            // the base class of all plug-ins:
            var pluginBaseType = Type.GetType("Bentley.Services.Core.PlugInSystem.PlugInBase");
            
            // find subtypes
            foreach (var file in files)
            {
                try
                {
                    Assembly asm = Assembly.LoadFrom(file.FullName);

                    var pluginTypes = asm.GetTypes().Where(type => type.IsClass)
                        .Where(type => type.IsPublic)
                        .Where(type => !type.IsAbstract)
                        .Where(type => pluginBaseType.IsAssignableFrom(type));

                    foreach (Type type in pluginTypes)
                    {
                        try
                        {
                            // A type that derives from PlugInBase but not from T fails the cast
                            // and is ignored. If a name is already present, Add throws
                            // ArgumentException, so the first plug-in loaded keeps that name.
                            var instance = (T)asm.CreateInstance(type.FullName);
                            if (instance != null)
                            {
                                Add(instance.InternalPlugInName, instance);
                            }
                        }
                        catch (InvalidCastException)
                        {
                        }
                        catch (ArgumentException)
                        {
                            // dll probably contains duplicate 
                        }
                    }
                }
                catch (Exception)
                {
                }
            }
        }
    }
}

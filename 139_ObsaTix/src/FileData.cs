/*
 * Holds a file's name, directory and creation time, defaulting to empty strings and the local time
 * at construction.
 */
using System;

namespace ObsaTix
{
    public class FileData
    {
        public FileData()
        {

        }
        /// <summary>
        /// The property initializers run first, then these assignments overwrite them.
        /// </summary>
        public FileData (string name, string directory, DateTime date)
        {
            Name = name;
            Directory = directory;
            CreateDate = date;
        }

        public string Name { get; set; } = "";
        public string Directory { get; set; } = "";
        public DateTime CreateDate { get; set; } = DateTime.Now;
    }
}

using System.IO;

namespace PELTELIN.CADD.Common
{
    /// <summary>
    /// File and folder helpers (052_CreateProject copies its project templates with them).
    /// </summary>
    public static class FileUtilities
    {
        /// <summary>
        /// Copies every file and folder under sourceDirectory into destinationDirectory (made as needed). Existing
        /// files are replaced only when overwrite is true; otherwise File.Copy throws on the first one.
        /// </summary>
        public static void CopyDirectory(string sourceDirectory, string destinationDirectory, bool overwrite)
        {
            DirectoryInfo source = new DirectoryInfo(sourceDirectory);
            if (!source.Exists)
                throw new DirectoryNotFoundException("Source folder not found: " + sourceDirectory);
            Directory.CreateDirectory(destinationDirectory);
            foreach (FileInfo file in source.GetFiles())
                file.CopyTo(Path.Combine(destinationDirectory, file.Name), overwrite);
            foreach (DirectoryInfo folder in source.GetDirectories())
                CopyDirectory(folder.FullName, Path.Combine(destinationDirectory, folder.Name), overwrite);
        }
    }
}

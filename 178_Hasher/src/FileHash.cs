/*
 * Holds one file's name, description and SHA-256 hash string as a settable record, created either
 * empty or from all three values.
 */
namespace Hasher
{
    public class FileHash
    {
        public string FileName { get; set; }
        public string FileDescription { get; set; }
        public string SHA256Hash { get; set; }

        public FileHash()
        {
        }

        public FileHash(string fileName, string fileDescription, string sHA256Hash)
        {
            FileName = fileName;

            FileDescription = fileDescription;
            SHA256Hash = sHA256Hash;
        }
    }
}

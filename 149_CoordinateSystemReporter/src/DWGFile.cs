/*
 * Holds one drawing's path, file name and coordinate system code.
 */
namespace CoordinateSystemReporter
{
    public class DWGFile
    {
        public string FilePath { get; set; }
        public string FileName { get; set; }
        public string CoordinateSystem { get; set; }
    }
}

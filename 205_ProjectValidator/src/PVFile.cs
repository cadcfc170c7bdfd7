using QCReport;

namespace ProjectValidator
{
    /// <summary>
    /// One file of the project: on disk, in a QC project report, or both, with the checks ProjectValidatorForm records for it.
    /// </summary>
    public class PVFile
    {
        public string FileName;
        public string FullFileName;
        public bool DGNorDWG;
        public bool PhysicalFile;
        public bool Duplicate;
        public bool QCInspected;
        public QCReportItem QCInspectedFile;
        public bool HashVerified;
        public bool ValidFileName;
        public bool CorrectFolder;
        public int Percentage;
        public int ProjectIndex;
    }
}

namespace PELTELIN.CADD.Standards.Core.Domain
{
    /// <summary>
    /// Holds the outcome of checking a file against its matching mask; every flag starts false
    /// until set.
    /// </summary>
    public class FileStatus
    {
        // checks for a File within it's matching File Mask expression in Rules.xml.

        public virtual bool ValidFileName { get; set; }
        public virtual bool CorrectFolder { get; set; }
        public virtual bool CriticalFile { get; set; }
    }
}

namespace PELTELIN.CADD.Standards.Core.Domain
{
    /// <summary>
    /// Domain copy of FileXmlData; unlike the XML side nothing is initialised, so unset strings are
    /// null.
    /// </summary>
    public class FileData
    {
        // file attributes
        public virtual string FileMask { get; set; } // file mask pattern
        public virtual string FileType { get; set; } // e.g. Model, Sheet, Seed ...
        public virtual string Description { get; set; } // e.g. Roadway 30% check print
        public virtual string Discipline { get; set; } // e.g. R, S, B ...
        public virtual string ModelName { get; set; } // model name for MicroStation dgn seed files.
        public virtual bool CriticalFile { get; set; } // critical physically in correct folder and has correct file name
        public virtual string ControlFile { get; set; } // control file e.g. KeySheet for sheets
        /// <summary>
        /// The format comment describes text built elsewhere; this class does not enforce it.
        /// </summary>
        public virtual string FileGroup { get; set; } // "FileGroup|{value}" or ""
        public virtual string TemplateFile { get; set; } // sheet template e.g. Full Sheet Set.xlsx
        public virtual string SeedFile { get; set; } // sheet template for MicroStation dgn sheet files.
        public virtual string Action { get; set; } // e.g. Cell Library
        public virtual string SheetOrder { get; set; } // key sheet page order e.g.
        public virtual string SheetPrefix { get; set; } // e.g. E
        public virtual string DrawingPrefix { get; set; } // e.g. W
        public virtual bool Inactive { get; set; } // True/False
    }
}

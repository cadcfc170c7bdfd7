/*
 * Holds one row of the file property report as plain strings, filled in by
 * KeyinCommands.ShowDialog and written out as one CSV line. Fields that could not be read hold a
 * single space, while LevelsUsed and Models stay null when their property is not found.
 */
namespace BentleyFilePropertyReporter
{
    class BentleyFileProperties
    {

        public string FileName { get; set; }
        public string Author { get; set; }
        public string FileSize { get; set; }
        public string RevisionNumber { get; set; }
        public string Editor { get; set; }
        public string LastSavedBy { get; set; }
        public string DateSaved { get; set; }
        public string DateCreated { get; set; }
        public string DatePlotted { get; set; }
        public string Format { get; set; }

        public string RevisionCount { get; set; }
        public string OriginalFormat { get; set; }

        public string TotalEditingTime { get; set; }

        public string Levels { get; set; }

        public string LevelsUsed { get; set; } 
        public string Models { get; set; }

    }
}

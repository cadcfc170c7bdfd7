// Stand-in for Autodesk.AutoCAD.DatabaseServices.DatabaseSummaryInfo: the drawing's properties; the stand-in keeps
// them as header values (LASTSAVEDBY is written when the drawing is saved).
namespace Autodesk.AutoCAD.DatabaseServices
{
    public struct DatabaseSummaryInfo
    {
        private readonly Database database;
        internal DatabaseSummaryInfo(Database database) { this.database = database; }

        public string LastSavedBy => database?.GetHeaderValue("LASTSAVEDBY") ?? "";
        public string Author => database?.GetHeaderValue("AUTHOR") ?? "";
        public string Title => database?.GetHeaderValue("TITLE") ?? "";
    }
}

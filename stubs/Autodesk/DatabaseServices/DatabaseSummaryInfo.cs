// Stand-in for Autodesk.AutoCAD.DatabaseServices.DatabaseSummaryInfo: the drawing's properties; the stand-in keeps
// them as header values (LASTSAVEDBY is written when the drawing is saved). One made by DatabaseSummaryInfoBuilder
// carries its own values until it is set as a drawing's SummaryInfo.
using System.Collections.Generic;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public struct DatabaseSummaryInfo
    {
        internal static readonly string[] Keys = { "TITLE", "SUBJECT", "AUTHOR", "KEYWORDS", "COMMENTS", "HYPERLINKBASE", "LASTSAVEDBY" };

        private readonly Database database;
        private readonly Dictionary<string, string> values;
        internal DatabaseSummaryInfo(Database database) { this.database = database; values = null; }
        internal DatabaseSummaryInfo(Dictionary<string, string> values) { database = null; this.values = values; }

        private string Get(string key) =>
            database != null ? database.GetHeaderValue(key) ?? "" : values != null && values.TryGetValue(key, out var v) ? v ?? "" : "";

        public string LastSavedBy => Get("LASTSAVEDBY");
        public string Author => Get("AUTHOR");
        public string Title => Get("TITLE");
        public string Subject => Get("SUBJECT");
        public string Keywords => Get("KEYWORDS");
        public string Comments => Get("COMMENTS");
        public string HyperlinkBase => Get("HYPERLINKBASE");

        internal void WriteTo(Database target)
        {
            foreach (var key in Keys)
                if (key != "LASTSAVEDBY") target.SetHeaderValue(key, Get(key));
        }
    }
}

// Stand-in for Autodesk.AutoCAD.DatabaseServices.DatabaseSummaryInfoBuilder: gathers a drawing's properties and
// makes the DatabaseSummaryInfo that is set on a drawing.
using System.Collections.Generic;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class DatabaseSummaryInfoBuilder
    {
        public DatabaseSummaryInfoBuilder() { }
        /// <summary>
        /// Copies six properties only: LastSavedBy, which the AutoCAD builder also carries, is
        /// dropped here.
        /// </summary>
        public DatabaseSummaryInfoBuilder(DatabaseSummaryInfo info)
        {
            Title = info.Title; Subject = info.Subject; Author = info.Author; Keywords = info.Keywords;
            Comments = info.Comments; HyperlinkBase = info.HyperlinkBase;
        }

        public string Title { get; set; } = "";
        public string Subject { get; set; } = "";
        public string Author { get; set; } = "";
        public string Keywords { get; set; } = "";
        public string Comments { get; set; } = "";
        public string HyperlinkBase { get; set; } = "";

        public DatabaseSummaryInfo ToDatabaseSummaryInfo() => new DatabaseSummaryInfo(new Dictionary<string, string>
        {
            { "TITLE", Title }, { "SUBJECT", Subject }, { "AUTHOR", Author }, { "KEYWORDS", Keywords },
            { "COMMENTS", Comments }, { "HYPERLINKBASE", HyperlinkBase },
        });
    }
}

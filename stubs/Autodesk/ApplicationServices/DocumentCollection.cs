// Stand-in for Autodesk.AutoCAD.ApplicationServices.DocumentCollection: the open drawings and the active one.
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.IO;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.ApplicationServices
{
    public sealed class DocumentCollection : IEnumerable<Document>, IEnumerable
    {
        private readonly List<Document> documents = new List<Document>();
        private Document active;

        internal DocumentCollection() { }

        public int Count => documents.Count;
        public bool IsApplicationContext => false;

        public Document MdiActiveDocument
        {
            get => active;
            set { if (value != null && !documents.Contains(value)) documents.Add(value); active = value; }
        }

        public Document CurrentDocument => active;

        /// <summary>A new drawing: from the template drawing when it exists, else a default drawing.</summary>
        public Document Add(string templateFileName)
        {
            var db = new Database(true, false);
            if (!string.IsNullOrEmpty(templateFileName) && File.Exists(templateFileName))
            {
                db = new Database(false, true);
                db.ReadDwgFile(templateFileName, FileOpenMode.OpenForReadAndAllShare, false, null);
            }
            int n = documents.Count + 1;
            return Activate(new Document(db, "Drawing" + n + ".dwg"));
        }

        public Document Open(string fileName) => Open(fileName, false, null);
        public Document Open(string fileName, bool forReadOnly) => Open(fileName, forReadOnly, null);

        public Document Open(string fileName, bool forReadOnly, string password)
        {
            var db = new Database(false, false);
            db.ReadDwgFile(fileName, FileOpenMode.OpenForReadAndAllShare, false, password);
            return Activate(new Document(db, fileName) { IsReadOnly = forReadOnly });
        }

        internal Document Activate(Document doc)
        {
            if (!documents.Contains(doc)) documents.Add(doc);
            active = doc;
            return doc;
        }

        internal void Remove(Document doc)
        {
            documents.Remove(doc);
            if (active == doc) active = documents.Count == 0 ? null : documents[documents.Count - 1];
        }

        public IEnumerator<Document> GetEnumerator() => documents.ToList().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }
}

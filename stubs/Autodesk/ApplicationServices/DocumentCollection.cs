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

        /// <summary>Raised when a drawing is opened or made (after it is added).</summary>
        public event DocumentCollectionEventHandler DocumentCreated;
        /// <summary>Raised when another drawing becomes the active one.</summary>
        public event DocumentCollectionEventHandler DocumentBecameCurrent;
        /// <summary>Raised as a drawing closes, before it leaves the collection.</summary>
        public event DocumentCollectionEventHandler DocumentToBeDestroyed;
        /// <summary>Raised when a drawing becomes the active one (with DocumentBecameCurrent).</summary>
        public event DocumentCollectionEventHandler DocumentActivated;
        /// <summary>Raised before the active drawing gives way to another.</summary>
        public event DocumentCollectionEventHandler DocumentToBeDeactivated;

        public Document MdiActiveDocument
        {
            get => active;
            set
            {
                bool added = value != null && !documents.Contains(value);
                if (added) documents.Add(value);
                SetActive(value);
                if (added) DocumentCreated?.Invoke(this, new DocumentCollectionEventArgs(value));
            }
        }

        private void SetActive(Document doc)
        {
            bool changed = active != doc;
            if (changed && active != null) DocumentToBeDeactivated?.Invoke(this, new DocumentCollectionEventArgs(active));
            active = doc;
            if (changed && doc != null) DocumentBecameCurrent?.Invoke(this, new DocumentCollectionEventArgs(doc));
            if (changed && doc != null) DocumentActivated?.Invoke(this, new DocumentCollectionEventArgs(doc));
        }

        /// <summary>The open drawing of that database (null when none).</summary>
        public Document GetDocument(Database database) => documents.FirstOrDefault(d => d.Database == database);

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
            bool added = !documents.Contains(doc);
            if (added) documents.Add(doc);
            SetActive(doc);
            if (added) DocumentCreated?.Invoke(this, new DocumentCollectionEventArgs(doc));
            return doc;
        }

        internal void Remove(Document doc)
        {
            if (documents.Contains(doc)) DocumentToBeDestroyed?.Invoke(this, new DocumentCollectionEventArgs(doc));
            documents.Remove(doc);
            if (active == doc) SetActive(documents.Count == 0 ? null : documents[documents.Count - 1]);
        }

        public IEnumerator<Document> GetEnumerator() => documents.ToList().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }
}

// Stand-in for Autodesk.Civil.DatabaseServices.Styles.LabelStyleCollection: the ids of a kind of label style. The
// styles of a drawing are kept in a dictionary of its named objects dictionary (one per kind); a collection made
// without a drawing is empty.
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.Civil.DatabaseServices.Styles
{
    public sealed class LabelStyleCollection : List<ObjectId>
    {
        private readonly Database database;
        private readonly string dictionaryName;

        public LabelStyleCollection() { }

        internal LabelStyleCollection(Database db, string name)
        {
            database = db;
            dictionaryName = name;
            var styles = Dictionary(false);
            if (styles != null) AddRange(styles.Cast<DBDictionaryEntry>().Select(e => e.Value).Where(id => !id.IsErased));
        }

        private DBDictionary Dictionary(bool create)
        {
            var nod = database?.NamedObjectsDictionaryId.Target as DBDictionary;
            if (nod == null) return null;
            if (nod.Contains(dictionaryName)) return nod.GetAt(dictionaryName).Target as DBDictionary;
            if (!create) return null;
            var dictionary = new DBDictionary();
            nod.SetAt(dictionaryName, dictionary);
            return dictionary;
        }

        public bool Contains(string name) => this.Any(id => (id.Target as LabelStyle)?.Name == name && !id.IsErased);

        public ObjectId this[string name] =>
            this.FirstOrDefault(id => (id.Target as LabelStyle)?.Name == name && !id.IsErased) is ObjectId id && !id.IsNull
                ? id : throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.KeyNotFound, "eKeyNotFound");

        /// <summary>Adds a new style of this kind with one text component ("Label Text").</summary>
        public ObjectId Add(string name)
        {
            if (Contains(name)) throw new System.ArgumentException("A style named " + name + " exists.");
            var styles = Dictionary(true) ?? throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.NotInDatabase, "eNotInDatabase");
            var style = new LabelStyle { Name = name };
            var id = styles.SetAt(name, style);
            style.AddComponent("Label Text", LabelStyleComponentType.Text);
            Add(id);
            return id;
        }
    }
}

// Stand-in for Autodesk.AutoCAD.DatabaseServices.Database: an in-memory drawing (symbol tables, blocks with
// their entities, dictionaries, header values). ReadDwgFile/SaveAs read and write the stand-in's own plain
// drawing file (AutodeskHost.DrawingFile), whatever the file's extension.
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.Runtime;
using AutodeskHost;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public partial class Database : IDisposable
    {
        internal readonly Dictionary<long, DBObject> objects = new Dictionary<long, DBObject>();
        internal readonly Dictionary<string, string> header = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        internal long nextHandle = 1;
        internal DBObject blockTable, layerTable, linetypeTable, textStyleTable, regAppTable, namedObjects;

        public Database() : this(true, false) { }

        public Database(bool buildDefaultDrawing, bool noDocument)
        {
            TransactionManager = new TransactionManager(this);
            if (buildDefaultDrawing) BuildDefault();
        }

        public TransactionManager TransactionManager { get; }
        /// <summary>The drawing's properties (last saved by, ...), kept in header values.</summary>
        public DatabaseSummaryInfo SummaryInfo { get => new DatabaseSummaryInfo(this); set => value.WriteTo(this); }
        public string Filename { get; internal set; } = "";
        public string OriginalFileName => Filename;

        public ObjectId BlockTableId => blockTable?.ObjectId ?? ObjectId.Null;
        public ObjectId LayerTableId => layerTable?.ObjectId ?? ObjectId.Null;
        public ObjectId LinetypeTableId => linetypeTable?.ObjectId ?? ObjectId.Null;
        public ObjectId TextStyleTableId => textStyleTable?.ObjectId ?? ObjectId.Null;
        public ObjectId RegAppTableId => regAppTable?.ObjectId ?? ObjectId.Null;
        public ObjectId NamedObjectsDictionaryId => namedObjects?.ObjectId ?? ObjectId.Null;
        public ObjectId CurrentSpaceId => SymbolUtilityServices.GetBlockModelSpaceId(this);

        /// <summary>The current layer (header value CLAYER, a layer name; layer 0 when unset or gone).</summary>
        public ObjectId Clayer
        {
            get
            {
                var lt = layerTable as LayerTable;
                if (lt == null) return ObjectId.Null;
                header.TryGetValue("CLAYER", out var name);
                return lt.Has(name ?? "0") ? lt[name ?? "0"] : (lt.Has("0") ? lt["0"] : ObjectId.Null);
            }
            set
            {
                header["CLAYER"] = ((SymbolTableRecord)value.Target).Name;
                if (Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument?.Database == this)
                    Autodesk.AutoCAD.ApplicationServices.Core.Application.RaiseSystemVariableChanged("CLAYER");
            }
        }

        /// <summary>Header values of the drawing, saved with it (system variables kept in the drawing).</summary>
        public string GetHeaderValue(string name) => header.TryGetValue(name, out var v) ? v : null;
        public void SetHeaderValue(string name, string value) { if (value == null) header.Remove(name); else header[name] = value; }

        private void BuildDefault()
        {
            blockTable = AddObject(new BlockTable(), null, null).Target;
            layerTable = AddObject(new LayerTable(), null, null).Target;
            linetypeTable = AddObject(new LinetypeTable(), null, null).Target;
            textStyleTable = AddObject(new TextStyleTable(), null, null).Target;
            regAppTable = AddObject(new RegAppTable(), null, null).Target;
            namedObjects = AddObject(new DBDictionary(), null, null).Target;
            ((BlockTable)blockTable).Add(new BlockTableRecord { Name = BlockTableRecord.ModelSpace });
            ((BlockTable)blockTable).Add(new BlockTableRecord { Name = BlockTableRecord.PaperSpace });
            foreach (var n in new[] { "ByBlock", "ByLayer", "Continuous" })
                ((LinetypeTable)linetypeTable).Add(new LinetypeTableRecord { Name = n });
            ((LayerTable)layerTable).Add(new LayerTableRecord { Name = "0", LinetypeObjectId = ((LinetypeTable)linetypeTable)["Continuous"] });
            ((TextStyleTable)textStyleTable).Add(new TextStyleTableRecord { Name = "Standard", FileName = "txt" });
            ((RegAppTable)regAppTable).Add(new RegAppTableRecord { Name = "ACAD" });
        }

        /// <summary>Reads a drawing file written by SaveAs, replacing this database's contents.</summary>
        public void ReadDwgFile(string fileName, FileOpenMode mode, bool allowCPConversion, string password)
        {
            DrawingFile.Load(this, fileName);
            Filename = fileName;
        }

        public void ReadDwgFile(string fileName, System.IO.FileShare fileSharing, bool allowCPConversion, string password)
            => ReadDwgFile(fileName, FileOpenMode.OpenForReadAndAllShare, allowCPConversion, password);

        /// <summary>The stand-in reads the whole file at once, so there is nothing left to load or release.</summary>
        public void CloseInput(bool closeFile) { }

        public void SaveAs(string fileName, DwgVersion version)
        {
            header["LASTSAVEDBY"] = Environment.UserName;
            DrawingFile.Save(this, fileName);
            Filename = fileName;
        }

        public void SaveAs(string fileName, bool bBakAndRename, DwgVersion version, object security) => SaveAs(fileName, version);

        public ObjectId GetObjectId(bool createIfNotFound, Handle objHandle, int identifier)
        {
            if (objects.TryGetValue(objHandle.Value, out var o) && !o.erased) return o.ObjectId;
            throw new Runtime.Exception(ErrorStatus.InvalidKey, "eInvalidKey: " + objHandle);
        }

        public bool TryGetObjectId(Handle objHandle, out ObjectId id)
        {
            id = objects.TryGetValue(objHandle.Value, out var o) && !o.erased ? o.ObjectId : ObjectId.Null;
            return !id.IsNull;
        }

        public void Dispose() { }

        internal bool HasRegApp(string name) => regAppTable is RegAppTable t && t.Has(name);

        /// <summary>Raised when an object is added to the drawing.</summary>
        public event ObjectEventHandler ObjectAppended;

        /// <summary>Puts a new object in this database under its owner (filed as key in a dictionary).</summary>
        internal ObjectId AddObject(DBObject obj, DBObject owner, string key)
        {
            obj.database = this;
            obj.handle = nextHandle++;
            obj.owner = owner;
            obj.ownerKey = key;
            obj.erased = false;
            objects[obj.handle] = obj;
            owner?.owned.Add(obj);
            TransactionManager.TopTransaction?.NoteAdded(obj);
            ObjectAppended?.Invoke(this, new ObjectEventArgs(obj));
            return obj.ObjectId;
        }

        /// <summary>Takes an object (and what it owns) out of the database, as if it had never been added.</summary>
        internal void RemoveObject(DBObject obj)
        {
            foreach (var child in obj.owned.ToList()) RemoveObject(child);
            obj.owner?.owned.Remove(obj);
            objects.Remove(obj.handle);
            obj.database = null;
            obj.owner = null;
        }

        internal void Clear()
        {
            objects.Clear();
            header.Clear();
            nextHandle = 1;
            blockTable = layerTable = linetypeTable = textStyleTable = regAppTable = namedObjects = null;
        }
    }
}

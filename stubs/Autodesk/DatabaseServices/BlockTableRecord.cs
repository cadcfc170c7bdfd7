// Stand-in for Autodesk.AutoCAD.DatabaseServices.BlockTableRecord: a block definition (or model/paper space)
// holding entities, enumerated as object ids in the order appended.
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed partial class BlockTableRecord : SymbolTableRecord, IEnumerable<ObjectId>, IEnumerable
    {
        private string comments = "";
        private Point3d origin;
        private string pathName = "";
        private bool explodable = true;

        public static string ModelSpace => "*Model_Space";
        public static string PaperSpace => "*Paper_Space";

        public string Comments { get => comments; set { RecordChange(); comments = value; } }
        public Point3d Origin { get => origin; set { RecordChange(); origin = value; } }
        public string PathName { get => pathName; set { RecordChange(); pathName = value; } }
        public bool Explodable { get => explodable; set { RecordChange(); explodable = value; } }

        public bool IsLayout => Name.StartsWith("*Model_Space", System.StringComparison.OrdinalIgnoreCase)
                                || Name.StartsWith("*Paper_Space", System.StringComparison.OrdinalIgnoreCase);
        public bool IsAnonymous => Name.StartsWith("*") && !IsLayout;
        public bool IsFromExternalReference => !string.IsNullOrEmpty(pathName);
        public bool IsFromOverlayReference => false;
        /// <summary>An attached drawing whose file is found (the stand-in reads it from PathName).</summary>
        public bool IsResolved => IsFromExternalReference && System.IO.File.Exists(pathName);

        /// <summary>The attached drawing read from its file; null when it is not found.</summary>
        public Database GetXrefDatabase(bool incrementUnresolved)
        {
            if (!IsResolved) return null;
            var db = new Database(false, true);
            db.ReadDwgFile(pathName, FileOpenMode.OpenForReadAndAllShare, false, null);
            return db;
        }
        public bool HasAttributeDefinitions => false;

        /// <summary>The layout of a model or paper space record (null id for other blocks): "Model" for model
        /// space, "Layout1", "Layout2"... for the paper spaces in name order.</summary>
        [AutodeskHost.HostTransient]
        public ObjectId LayoutId => AutodeskHost.LayoutDictionary.LayoutOf(this);

        public ObjectId AppendEntity(Entity entity)
        {
            if (entity.Database != null) throw new Runtime.Exception(ErrorStatus.AlreadyInDb);
            if (database == null) throw new Runtime.Exception(ErrorStatus.NotInDatabase);
            RecordChange();
            return database.AddObject(entity, this, null);
        }

        public IEnumerator<ObjectId> GetEnumerator() => Owned.Select(o => o.ObjectId).ToList().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();

        public BlockTableRecord IncludingErased => this;
    }
}

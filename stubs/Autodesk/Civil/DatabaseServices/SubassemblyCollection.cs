// Stand-in for Autodesk.Civil.DatabaseServices.SubassemblyCollection: the ids of a drawing's subassemblies (the
// Subassembly objects of its model space), read when enumerated.
using System.Collections;
using System.Collections.Generic;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.Civil.DatabaseServices
{
    public class SubassemblyCollection : IEnumerable
    {
        private readonly Database database;

        internal SubassemblyCollection(Database database) { this.database = database; }

        private List<ObjectId> Ids()
        {
            var ids = new List<ObjectId>();
            if (SymbolUtilityServices.GetBlockModelSpaceId(database).Target is BlockTableRecord ms)
                foreach (ObjectId id in ms) if (id.Target is Subassembly && !id.IsErased) ids.Add(id);
            return ids;
        }

        public int Count => Ids().Count;

        public IEnumerator GetEnumerator() => Ids().GetEnumerator();
    }
}

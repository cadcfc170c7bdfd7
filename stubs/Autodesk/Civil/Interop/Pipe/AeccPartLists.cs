// Stand-in for Autodesk.AECC.Interop.Pipe.AeccPartLists (Civil pipe-network COM interop): the drawing's part lists
// (see AeccPipeSettingsRoot for where the stand-in keeps them), read when enumerated.
using System.Collections;
using System.Collections.Generic;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AECC.Interop.Pipe
{
    /// <summary>
    /// Count and enumeration rebuild every list from the drawing each time; Civil 3D's collection
    /// also has Item by index, which is absent here.
    /// </summary>
    public class AeccPartLists : IEnumerable
    {
        private readonly Database database;

        internal AeccPartLists(Database database) { this.database = database; }

        private List<AeccPartList> Read()
        {
            var lists = new List<AeccPartList>();
            using (var tr = database.TransactionManager.StartOpenCloseTransaction())
            {
                var nod = (DBDictionary)tr.GetObject(database.NamedObjectsDictionaryId, OpenMode.ForRead);
                if (nod.Contains(AeccPipeSettingsRoot.DictionaryName))
                {
                    var all = (DBDictionary)tr.GetObject(nod.GetAt(AeccPipeSettingsRoot.DictionaryName), OpenMode.ForRead);
                    foreach (DBDictionaryEntry list in all)
                    {
                        var families = new List<AeccPartFamily>();
                        foreach (DBDictionaryEntry family in (DBDictionary)tr.GetObject(list.Value, OpenMode.ForRead))
                        {
                            var data = ((Xrecord)tr.GetObject(family.Value, OpenMode.ForRead)).Data?.AsArray() ?? new TypedValue[0];
                            var domain = AeccDomainType.aeccDomPipe;
                            var sizes = new List<AeccPartSizeFilter>();
                            foreach (var v in data)
                            {
                                if (v.TypeCode == 1) domain = "Structure".Equals(v.Value) ? AeccDomainType.aeccDomStructure : AeccDomainType.aeccDomPipe;
                                else if (v.TypeCode == 300) sizes.Add(new AeccPartSizeFilter((string)v.Value));
                            }
                            families.Add(new AeccPartFamily(family.Key, domain, new AeccPartSizeFilters(sizes)));
                        }
                        lists.Add(new AeccPartList(list.Key, families));
                    }
                }
                tr.Commit();
            }
            return lists;
        }

        public int Count => Read().Count;

        public IEnumerator GetEnumerator() => Read().GetEnumerator();
    }
}

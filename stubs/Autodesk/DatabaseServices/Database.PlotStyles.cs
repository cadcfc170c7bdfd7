// Stand-in for Autodesk.AutoCAD.DatabaseServices.Database (continued): plot styles. PlotStyleMode is true for a
// colour-dependent drawing, false for one with named plot styles (header PSTYLEMODE, "1" or "0"; colour-dependent when
// unset). The named styles are the entries of the dictionary ACAD_PLOTSTYLENAME in the named-objects dictionary, made
// with its "Normal" entry (the default) when first asked for. PlotStyleNameId is the current style (header CPLOTSTYLE,
// ByLayer when unset).
namespace Autodesk.AutoCAD.DatabaseServices
{
    public partial class Database
    {
        public bool PlotStyleMode
        {
            get => GetHeaderValue("PSTYLEMODE") != "0";
            set => SetHeaderValue("PSTYLEMODE", value ? "1" : "0");
        }

        public ObjectId PlotStyleNameDictionaryId
        {
            get
            {
                var nod = (DBDictionary)NamedObjectsDictionaryId.Target;
                if (nod == null) return ObjectId.Null;
                if (nod.Contains("ACAD_PLOTSTYLENAME")) return nod.GetAt("ACAD_PLOTSTYLENAME");
                var dict = new DictionaryWithDefaultDictionary();
                var id = nod.SetAt("ACAD_PLOTSTYLENAME", dict);
                dict.DefaultId = dict.SetAt("Normal", new PlaceHolder());
                return id;
            }
        }

        public PlotStyleDescriptor PlotStyleNameId
        {
            get
            {
                string name = GetHeaderValue("CPLOTSTYLE") ?? "ByLayer";
                if (string.Equals(name, "ByLayer", System.StringComparison.OrdinalIgnoreCase))
                    return new PlotStyleDescriptor(ObjectId.Null, PlotStyleNameType.PlotStyleNameByLayer, "ByLayer");
                if (string.Equals(name, "ByBlock", System.StringComparison.OrdinalIgnoreCase))
                    return new PlotStyleDescriptor(ObjectId.Null, PlotStyleNameType.PlotStyleNameByBlock, "ByBlock");
                var dict = (DBDictionary)PlotStyleNameDictionaryId.Target;
                return new PlotStyleDescriptor(dict.Contains(name) ? dict.GetAt(name) : ObjectId.Null, PlotStyleNameType.PlotStyleNameById, name);
            }
        }
    }
}

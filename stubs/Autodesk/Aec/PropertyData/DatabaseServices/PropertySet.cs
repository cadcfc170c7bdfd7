// Stand-in for Autodesk.Aec.PropertyData.DatabaseServices.PropertySet: the values of one property-set
// definition on one drawing object (filed in the object's extension dictionary). Properties are numbered in
// the definition's order; each value keeps its type (text, double, int, bool) and is saved with the drawing
// (value Values: "kind:value" entries separated by U+001E, in property order).
using System;
using System.Globalization;
using System.Linq;
using Autodesk.Aec.PropertyData;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.Aec.PropertyData.DatabaseServices
{
    public class PropertySet : Autodesk.AutoCAD.DatabaseServices.DBObject
    {
        private const char Sep = '\u001e';
        private ObjectId definition;
        private string values = "";

        public ObjectId PropertySetDefinition { get => definition; set { RecordChange(); definition = value; } }
        public string Values { get => values; set { RecordChange(); values = value ?? ""; } }

        private PropertySetDefinition Definition => (PropertySetDefinition)definition.GetObject(OpenMode.ForRead);

        [AutodeskHost.HostTransient]
        public string PropertySetDefinitionName => Definition.Database == null ? "" : ((DBDictionary)Definition.OwnerId.GetObject(OpenMode.ForRead)).NameAt(definition);

        /// <summary>The number of the named property (exact name); the host's eInvalidInput when the definition has none.</summary>
        public int PropertyNameToId(string name)
        {
            int i = Definition.Entries.Select(e => e.name).ToList().IndexOf(name);
            if (i < 0) throw new Autodesk.AutoCAD.Runtime.Exception(ErrorStatus.InvalidInput, "No property " + name + ".");
            return i;
        }

        private string[] Parts()
        {
            var parts = values.Split(Sep);
            int n = Definition.Entries.Count();
            return Enumerable.Range(0, n).Select(i => i < parts.Length ? parts[i] : "").ToArray();
        }

        public object GetAt(int id)
        {
            var type = Definition.Entries.ElementAt(id).type;
            string v = Parts()[id];
            switch (type)
            {
                case DataType.Real: return v == "" ? 0.0 : double.Parse(v, CultureInfo.InvariantCulture);
                case DataType.Integer: return v == "" ? 0 : int.Parse(v, CultureInfo.InvariantCulture);
                case DataType.TrueFalse: return v == "True";
                default: return v;
            }
        }

        public void SetAt(int id, object value)
        {
            var type = Definition.Entries.ElementAt(id).type;
            var parts = Parts();
            parts[id] = value == null ? "" : type == DataType.Text ? value.ToString() : Convert.ToString(Convert.ChangeType(value,
                type == DataType.Real ? typeof(double) : type == DataType.Integer ? typeof(int) : typeof(bool), CultureInfo.InvariantCulture), CultureInfo.InvariantCulture);
            Values = string.Join(Sep.ToString(), parts);
        }
    }
}

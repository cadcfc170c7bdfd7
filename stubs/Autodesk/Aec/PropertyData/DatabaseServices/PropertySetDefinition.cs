// Stand-in for Autodesk.Aec.PropertyData.DatabaseServices.PropertySetDefinition: a named property-set
// definition, filed in the drawing's DictionaryPropertySetDefinitions under its name. Its properties are kept as
// text, one "name:DataType" an entry, separated by ';' (e.g. "PoleNumber:Text;LocationX:Real"), and saved with the
// drawing.
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.Aec.PropertyData;

namespace Autodesk.Aec.PropertyData.DatabaseServices
{
    public class PropertySetDefinition : Autodesk.AutoCAD.DatabaseServices.DBObject
    {
        private string properties = "";

        public string Properties { get => properties; set { RecordChange(); properties = value ?? ""; } }

        internal IEnumerable<(string name, DataType type)> Entries =>
            properties.Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries).Select(e =>
            {
                var p = e.Split(':');
                return (p[0].Trim(), p.Length > 1 ? (DataType)Enum.Parse(typeof(DataType), p[1].Trim(), true) : DataType.Text);
            });
    }
}

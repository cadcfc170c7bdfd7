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

        private string defaults = "";

        /// <summary>The properties' default values, "name=value" entries separated by '\n'.</summary>
        public string DefaultValues { get => defaults; set { RecordChange(); defaults = value ?? ""; } }

        /// <summary>The definition's properties, in order, with their default values (DefaultValues).</summary>
        [AutodeskHost.HostTransient] public PropertyDefinitionCollection Definitions
        {
            get
            {
                var list = new PropertyDefinitionCollection();
                foreach (var (name, type) in Entries) list.Add(new PropertyDefinition(this, name, type));
                return list;
            }
        }

        internal string GetDefault(string name) =>
            defaults.Split('\n').Select(l => l.Split(new[] { '=' }, 2)).Where(p => p.Length == 2 && p[0] == name).Select(p => p[1]).FirstOrDefault();

        internal void SetDefault(string name, string value)
        {
            RecordChange();
            defaults = string.Join("\n", defaults.Split(new[] { '\n' }, StringSplitOptions.RemoveEmptyEntries)
                .Where(l => l.Split('=')[0] != name).Concat(new[] { name + "=" + value }));
        }

        internal IEnumerable<(string name, DataType type)> Entries =>
            properties.Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries).Select(e =>
            {
                var p = e.Split(':');
                return (p[0].Trim(), p.Length > 1 ? (DataType)Enum.Parse(typeof(DataType), p[1].Trim(), true) : DataType.Text);
            });
    }
}

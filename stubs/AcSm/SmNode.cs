// Part of the sheet-set stand-in (AcSm.Host): one component of a sheet-set database (type "AcSmSheetSet",
// "AcSmSubset" or "AcSmSheet") with its values, custom properties (in the order they were set), new-sheet
// location, default template layout, sheet layout reference and child components.
using System.Collections.Generic;
using System.Linq;

namespace AcSmHost
{
    public class SmNode
    {
        public SmNode(string typeName) { TypeName = typeName; }

        public string TypeName { get; }
        public string Name { get; set; } = "";
        public string Desc { get; set; } = "";
        public string Title { get; set; } = "";
        public string Number { get; set; } = "";
        public bool DoNotPlot { get; set; }
        public bool PromptForDwt { get; set; }
        public string NewSheetLocation { get; set; } = "";
        public string DwtFileName { get; set; } = "";
        public string DwtLayoutName { get; set; } = "";
        public string LayoutFileName { get; set; } = "";
        public string LayoutName { get; set; } = "";
        public List<KeyValuePair<string, SmProperty>> Properties { get; } = new List<KeyValuePair<string, SmProperty>>();
        public List<SmNode> Children { get; } = new List<SmNode>();
        public SmNode Parent { get; set; }
        public SmDatabase Database { get; set; }

        public SmProperty GetProperty(string name) => Properties.FirstOrDefault(p => p.Key == name).Value;

        public void SetProperty(string name, SmProperty value)
        {
            int i = Properties.FindIndex(p => p.Key == name);
            if (i >= 0) Properties[i] = new KeyValuePair<string, SmProperty>(name, value);
            else Properties.Add(new KeyValuePair<string, SmProperty>(name, value));
        }

        public void RemoveProperty(string name) => Properties.RemoveAll(p => p.Key == name);

        /// <summary>Adds a child before the given one (at the end when before is null or no child of this node).</summary>
        public void Insert(SmNode child, SmNode before)
        {
            child.Parent?.Children.Remove(child);
            int i = before == null ? -1 : Children.IndexOf(before);
            if (i < 0) Children.Add(child); else Children.Insert(i, child);
            child.Parent = this;
            child.Database = Database;
        }
    }
}

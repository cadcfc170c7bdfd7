// Stand-in for the host's COM property reader (Bentley.Interop.MicroStationDGN.PropertyHandler). For a design file it
// knows the access strings FileSize (bytes on disk), DesignRevisionCount, OriginalFileFormat, Levels, LevelsUsed and
// Models (counts), all read from the stand-in's DesignData, and the file's further properties (set with setValue); for an element, Priority (its display priority) and the properties of its attached item types.
using System.IO;
using System.Linq;

namespace Bentley.Interop.MicroStationDGN
{
    public class PropertyHandler : global::MicroStationDGN.PropertyHandler
    {
        private readonly object target;
        private object selected;
        private string fileProperty;
        private string selectedName;

        internal PropertyHandler(object target)
        {
            this.target = target;
        }

        public bool SelectByAccessString(string AccessString)
        {
            selected = null;
            fileProperty = null;
            selectedName = null;
            Bentley.Host.Com.ElementObject element = target as Bentley.Host.Com.ElementObject;
            if (element != null)
            {
                // A property of an item type attached to the element, kept as "<item type>.<property>".
                string itemKey = System.Linq.Enumerable.FirstOrDefault(element.Data.Values.Keys,
                    k => k.EndsWith("." + AccessString) && k.IndexOf('.') == k.Length - AccessString.Length - 1);
                if (itemKey != null)
                {
                    selectedName = itemKey;
                    selected = element.Data.Values[itemKey];
                    return true;
                }
                // An element's display priority, kept in its "priority" value.
                if (AccessString != "Priority")
                    return false;
                selectedName = "priority";
                selected = (int)element.Data.Number("priority");
                return true;
            }
            DesignFile file = target as DesignFile;
            if (file == null)
                return false;
            switch (AccessString)
            {
                case "FileSize":
                    if (file.Data.Path == null || !File.Exists(file.Data.Path)) return false;
                    selected = new FileInfo(file.Data.Path).Length;
                    break;
                case "DesignRevisionCount":
                    selected = file.Data.RevisionCount;
                    break;
                case "OriginalFileFormat":
                    selected = DesignFile.FormatOf(file.Data.OriginalFormat);
                    break;
                case "Levels":
                    selected = file.Data.Levels.Count;
                    break;
                case "LevelsUsed":
                    selected = file.Data.UsedLevels().Count();
                    break;
                case "Models":
                    selected = file.Data.Models.Count;
                    break;
                default:
                    // A further property of the file (a work set's description, numbers, names, ...).
                    string value;
                    if (!file.Data.Properties.TryGetValue(AccessString, out value))
                        return false;
                    fileProperty = AccessString;
                    selected = value;
                    break;
            }
            return true;
        }

        /// <summary>Sets the selected element property, or the selected further property of the design file and writes the file.</summary>
        public void setValue(object Value)
        {
            Bentley.Host.Com.ElementObject element = target as Bentley.Host.Com.ElementObject;
            if (element != null && selectedName != null && selectedName.Contains("."))
            {
                // an item type's property: kept as text
                element.Data.Values[selectedName] = System.Convert.ToString(Value, System.Globalization.CultureInfo.InvariantCulture);
                selected = Value;
                return;
            }
            if (element != null && selectedName != null)
            {
                element.Set(selectedName, System.Convert.ToDouble(Value, System.Globalization.CultureInfo.InvariantCulture));
                selected = Value;
                return;
            }
            DesignFile file = target as DesignFile;
            if (file == null || fileProperty == null)
                throw new System.InvalidOperationException("No file property selected");
            file.Data.Properties[fileProperty] = System.Convert.ToString(Value, System.Globalization.CultureInfo.InvariantCulture);
            selected = Value;
            if (file.Data.Path != null)
                Bentley.Host.DesignFileFormat.Save(file.Data, file.Data.Path);
        }

        /// <summary>As setValue (the interop's by-reference form); generic, so that to Visual Basic, where names ignore case,
        /// it is another overload than setValue.</summary>
        public void SetValue<T>(ref T Value)
        {
            setValue(Value);
        }

        public object GetValue()
        {
            return selected;
        }
    }
}

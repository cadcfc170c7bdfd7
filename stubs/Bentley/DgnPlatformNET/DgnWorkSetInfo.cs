// Stand-in for the host's work set information of a design file (Bentley.DgnPlatformNET.DgnWorkSetInfo): the name,
// description and named properties of a work set, kept in the file's properties ("WorkSet", "WorkSet.Description",
// "WorkSet.Property.<name>").
using System.Collections.Generic;
using System.Linq;

namespace Bentley.DgnPlatformNET
{
    public class DgnWorkSetInfo
    {
        private const string Property = "WorkSet";
        private const string DescriptionProperty = "WorkSet.Description";
        private const string NamedProperty = "WorkSet.Property.";
        private readonly Dictionary<string, string> properties = new Dictionary<string, string>();

        private DgnWorkSetInfo(string name)
        {
            Name = name;
        }

        public string Name { get; set; }

        public string Description { get; set; } = string.Empty;

        public static bool ExistsOnDgnFile(DgnFile file)
        {
            return file.Data != null && file.Data.Properties.ContainsKey(Property);
        }

        /// <summary>The file's work set information; null when it has none.</summary>
        public static DgnWorkSetInfo ExtractFromDgnFile(DgnFile file)
        {
            if (!ExistsOnDgnFile(file))
                return null;
            DgnWorkSetInfo info = new DgnWorkSetInfo(file.Data.Properties[Property]);
            string description;
            if (file.Data.Properties.TryGetValue(DescriptionProperty, out description))
                info.Description = description;
            foreach (KeyValuePair<string, string> p in file.Data.Properties.Where(p => p.Key.StartsWith(NamedProperty)))
                info.properties[p.Key.Substring(NamedProperty.Length)] = p.Value;
            return info;
        }

        /// <summary>Adds a property; an error when the work set already has one of that name.</summary>
        public WorkSetStatus AddProperty(string name, string value)
        {
            if (properties.ContainsKey(name))
                return WorkSetStatus.Error;
            properties[name] = value ?? string.Empty;
            return WorkSetStatus.Success;
        }

        /// <summary>Adds a date property, kept as its sortable text (yyyy-MM-ddTHH:mm:ss).</summary>
        public WorkSetStatus AddProperty(string name, System.DateTime value)
        {
            return AddProperty(name, value.ToString("s", System.Globalization.CultureInfo.InvariantCulture));
        }

        /// <summary>Removes a property; an error when the work set has none of that name.</summary>
        public WorkSetStatus RemoveProperty(string name)
        {
            return properties.Remove(name) ? WorkSetStatus.Success : WorkSetStatus.Error;
        }

        public WorkSetStatus Write(DgnFile file)
        {
            if (file.Data == null)
                return WorkSetStatus.Error;
            file.Data.Properties[Property] = Name;
            file.Data.Properties[DescriptionProperty] = Description ?? string.Empty;
            foreach (string key in file.Data.Properties.Keys.Where(k => k.StartsWith(NamedProperty)).ToList())
                file.Data.Properties.Remove(key);
            foreach (KeyValuePair<string, string> p in properties)
                file.Data.Properties[NamedProperty + p.Key] = p.Value;
            return WorkSetStatus.Success;
        }
    }
}

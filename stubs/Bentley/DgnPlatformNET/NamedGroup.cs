// Stand-in for the host's named group (Bentley.DgnPlatformNET.NamedGroup): a named set of element ids of a model, kept
// in the design file's properties as "NamedGroup:<model>:<name>" = "<description>|<id>,<id>,..." once written to the
// file.
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Bentley.Host;

namespace Bentley.DgnPlatformNET
{
    public class NamedGroup
    {
        internal const string Prefix = "NamedGroup:";
        private readonly ModelData model;
        private readonly List<long> members = new List<long>();

        public NamedGroup(string name, string description, NamedGroupFlags flags, DgnModel model)
        {
            Name = name;
            Description = description ?? string.Empty;
            this.model = model.Data;
        }

        /// <summary>The group as written in its model's file, or null.</summary>
        internal static NamedGroup Read(DgnModel model, string name)
        {
            string stored;
            if (!model.Data.Design.Properties.TryGetValue(Key(model.Data, name), out stored))
                return null;
            int bar = stored.LastIndexOf('|');
            NamedGroup group = new NamedGroup(name, stored.Substring(0, bar), null, model);
            group.members.AddRange(stored.Substring(bar + 1).Split(new[] { ',' }, System.StringSplitOptions.RemoveEmptyEntries).Select(id => long.Parse(id, CultureInfo.InvariantCulture)));
            return group;
        }

        private static string Key(ModelData model, string name)
        {
            return Prefix + model.Name + ":" + name;
        }

        public string Name { get; }
        public string Description { get; }

        /// <summary>The ids of the group's members.</summary>
        public IEnumerable<long> MemberIds
        {
            get { return members; }
        }

        public StatusInt AddMember(long elementId, DgnModelRef modelRef, NamedGroupMemberFlags flags)
        {
            if (!members.Contains(elementId))
                members.Add(elementId);
            return StatusInt.Success;
        }

        public StatusInt WriteToFile(bool preserveElementIds)
        {
            model.Design.Properties[Key(model, Name)] = Description + "|" + string.Join(",", members.Select(id => id.ToString(CultureInfo.InvariantCulture)));
            return StatusInt.Success;
        }
    }
}

// Stand-in for the host's earlier names of a schema or class (Bentley.ECObjects.Schema.PreviousNameCollection): the names
// and schema full names it had before, so data stored under them still loads.
using System.Collections.Generic;

namespace Bentley.ECObjects.Schema
{
    public class PreviousNameCollection
    {
        private readonly List<PreviousNameEntry> entries = new List<PreviousNameEntry>();

        public PreviousNameCollection(object owner)
        {
            Owner = owner;
        }

        public object Owner { get; }

        public IList<PreviousNameEntry> Entries
        {
            get { return entries.AsReadOnly(); }
        }

        public void AddPreviousNameEntry(string previousName, string previousSchemaFullName, bool isInverse)
        {
            entries.Add(new PreviousNameEntry(previousName, previousSchemaFullName, isInverse));
        }
    }

    /// <summary>One earlier name (see PreviousNameCollection).</summary>
    public sealed class PreviousNameEntry
    {
        public PreviousNameEntry(string name, string schemaFullName, bool isInverse)
        {
            Name = name;
            SchemaFullName = schemaFullName;
            IsInverse = isInverse;
        }

        public string Name { get; }
        public string SchemaFullName { get; }
        public bool IsInverse { get; }
    }
}

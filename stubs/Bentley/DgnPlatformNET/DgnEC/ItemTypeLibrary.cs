// Stand-in for the host's item type library of a design file (Bentley.DgnPlatformNET.DgnEC.ItemTypeLibrary): named item
// types; FindByName finds a library only once it has been written to the file.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using Bentley.Host;

namespace Bentley.DgnPlatformNET.DgnEC
{
    public partial class ItemTypeLibrary : IDisposable
    {
        private static readonly ConditionalWeakTable<DesignData, List<ItemTypeLibrary>> written = new ConditionalWeakTable<DesignData, List<ItemTypeLibrary>>();
        private readonly DgnFile file;
        private readonly List<ItemType> itemTypes = new List<ItemType>();

        private ItemTypeLibrary(string name, DgnFile file)
        {
            Name = name;
            this.file = file;
        }

        public string Name { get; }

        public IEnumerable<ItemType> ItemTypes
        {
            get { return itemTypes; }
        }

        public static ItemTypeLibrary Create(string name, DgnFile file)
        {
            return new ItemTypeLibrary(name, file);
        }

        public static ItemTypeLibrary FindByName(string name, DgnFile file)
        {
            if (file == null) return null;
            return written.GetOrCreateValue(file.Data).FirstOrDefault(l => l.Name == name);
        }

        /// <summary>The libraries written to that file.</summary>
        internal static IEnumerable<ItemTypeLibrary> WrittenTo(DesignData design)
        {
            return written.GetOrCreateValue(design);
        }

        public ItemType AddItemType(string name)
        {
            ItemType itemType = new ItemType(name, this);
            itemTypes.Add(itemType);
            return itemType;
        }

        public ItemType GetItemTypeByName(string name)
        {
            return itemTypes.FirstOrDefault(t => t.Name == name);
        }

        /// <summary>The libraries written to the file.</summary>
        public static IEnumerable<ItemTypeLibrary> PopulateListFromFile(DgnFile file)
        {
            return file == null ? new ItemTypeLibrary[0] : written.GetOrCreateValue(file.Data).ToArray();
        }

        /// <summary>The name of the EC schema the library's item types are classes of.</summary>
        internal string SchemaName
        {
            get { return "DgnCustomItemTypes_" + Name; }
        }

        /// <summary>Stores the library in its file (replacing one of the same name), with its schema (version 1.0, a class
        /// an item type) among the file's schemas.</summary>
        public bool Write()
        {
            List<ItemTypeLibrary> libraries = written.GetOrCreateValue(file.Data);
            libraries.RemoveAll(l => l.Name == Name);
            libraries.Add(this);
            Bentley.ECObjects.Schema.ECSchema schema = new Bentley.ECObjects.Schema.ECSchema(SchemaName, 1, 0, "ItemTypes");
            foreach (ItemType itemType in itemTypes)
            {
                itemType.EcClass = itemType.CreateEcClass();
                schema.AddClass(itemType.EcClass);
            }
            List<Bentley.ECObjects.Schema.IECSchema> schemas = DesignSchemas.Of(file.Data);
            schemas.RemoveAll(s => s.Name == SchemaName);
            schemas.Add(schema);
            return true;
        }

        /// <summary>A copy of the library (its item types and their properties) for another file, not yet written.</summary>
        public ItemTypeLibrary CloneForFile(DgnFile targetFile)
        {
            ItemTypeLibrary clone = new ItemTypeLibrary(Name, targetFile);
            foreach (ItemType itemType in itemTypes)
            {
                ItemType copy = clone.AddItemType(itemType.Name);
                foreach (CustomProperty property in itemType)
                {
                    CustomProperty copied = copy.AddProperty(property.Name);
                    copied.Type = property.Type;
                    copied.DefaultValue = property.DefaultValue;
                }
            }
            return clone;
        }

        public void Dispose()
        {
        }
    }
}

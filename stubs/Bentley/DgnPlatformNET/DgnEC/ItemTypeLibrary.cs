// Stand-in for the host's item type library of a design file (Bentley.DgnPlatformNET.DgnEC.ItemTypeLibrary): named item
// types; FindByName finds a library only once it has been written to the file.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using Bentley.Host;

namespace Bentley.DgnPlatformNET.DgnEC
{
    public class ItemTypeLibrary : IDisposable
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

        /// <summary>Stores the library in its file (replacing one of the same name).</summary>
        public bool Write()
        {
            List<ItemTypeLibrary> libraries = written.GetOrCreateValue(file.Data);
            libraries.RemoveAll(l => l.Name == Name);
            libraries.Add(this);
            return true;
        }

        public void Dispose()
        {
        }
    }
}

// Stand-in for DevComponents.DotNetBar.SubItemsCollection: the items of a bar or the sub-items of an item, in order;
// adding an item makes the owner its parent.
using System.Collections.ObjectModel;

namespace DevComponents.DotNetBar
{
    public class SubItemsCollection : Collection<BaseItem>
    {
        private readonly BaseItem owner;
        private readonly Bar bar;

        internal SubItemsCollection(BaseItem owner, Bar bar)
        {
            this.owner = owner;
            this.bar = bar;
        }

        public void AddRange(BaseItem[] items)
        {
            foreach (BaseItem item in items) Add(item);
        }

        public BaseItem this[string name]
        {
            get
            {
                foreach (BaseItem item in this) if (item.Name == name) return item;
                return null;
            }
        }

        public bool Contains(string name)
        {
            return this[name] != null;
        }

        protected override void InsertItem(int index, BaseItem item)
        {
            item.Parent = owner;
            item.ContainerBar = bar ?? owner?.ContainerBar;
            base.InsertItem(index, item);
        }

        protected override void RemoveItem(int index)
        {
            this[index].Parent = null;
            base.RemoveItem(index);
        }

        protected override void ClearItems()
        {
            foreach (BaseItem item in this) item.Parent = null;
            base.ClearItems();
        }
    }
}
